Imports ZallaZa.CommonLib

Namespace ImpErt

    ''' <summary>
    ''' Holds one scanned item. Its three sets use the comma separator and keep no duplicates.
    ''' </summary>
    Public Class clsLeolvasottTeteles
        Inherits clsLeolvasottObjektum

        ''' <summary>
        ''' These four start as empty strings, while the other string fields start as Nothing, so
        ''' their getters return an empty string rather than Nothing until a value is assigned.
        ''' </summary>
        Private msFeladoAzonosito As String = ""
        Private msCDV As String = ""
        Private msTipus As String = ""
        Private msOrszagKod As String = ""
        ''' <summary>
        ''' Defaults to "0000" until set.
        ''' </summary>
        Private msCimIr As String = "0000"
        ''' <summary>
        ''' The amount starts at 0 and both flags at False. mbTeteles backs bTetelesLeolvasas and
        ''' mbCsomag backs bEgyebParamAlapjanCsomag, so the field and property names do not match
        ''' one to one.
        ''' </summary>
        Private mdUVOsszeg As Decimal = 0
        Private mbTeteles As Boolean = False
        Private mbCsomag As Boolean = False
        ''' <summary>
        ''' With no initializer, sAzonosito returns Nothing until set. sFormaz and sEgyediID still
        ''' build a string, because VB concatenation with &amp; treats Nothing as an empty string.
        ''' </summary>
        Private msAzonosito As String
        Private msErtRelacio As String
        ''' <summary>
        ''' Exposed as sTC, and it comes first in both sFormaz and sEgyediID.
        ''' </summary>
        Private msTranzakcioKod As String
        ''' <summary>
        ''' The three sets are created together with the object, so the string properties over them
        ''' can be read or set at once. mshAlapertKSz is reached only through sAlapertKSz.
        ''' </summary>
        Private mshAlapertKSz As New clsHalmaz
        Private mshAlapszolgaltatas As New clsHalmaz
        Private mshValaszthatoKSz As New clsHalmaz
        ''' <summary>
        ''' Like msCimzettIrszam and msSzolgViszony, this stays Nothing until set.
        ''' </summary>
        Private msSzallitmanyAzonosito As String
        Private msCimzettIrszam As String
        Private msSzolgViszony As String

        Public Property sSzolgViszony() As String
            Get
                Return msSzolgViszony
            End Get
            Set(ByVal value As String)
                msSzolgViszony = value
            End Set
        End Property

        ''' <summary>
        ''' A set assigned here replaces the one created with the object for every later read.
        ''' </summary>
        Public Property shValaszthatoKSz() As clsHalmaz
            Get
                ' Returns the stored set itself, not a copy, so changes made through it change
                ' this object. The setter keeps the caller's instance.
                Dim hRet As clsHalmaz = mshValaszthatoKSz
                Return hRet
            End Get
            Set(ByVal value As clsHalmaz)
                mshValaszthatoKSz = value
            End Set
        End Property

        Public ReadOnly Property hAlapszolgaltatas() As clsHalmaz
            Get
                ' Only the reference is read-only. The content can be changed through it and also
                ' through sAlapszolgaltatas.
                Return mshAlapszolgaltatas
            End Get
        End Property

        Public Property sAzonosito() As String
            Get
                Return msAzonosito
            End Get
            Set(ByVal value As String)
                msAzonosito = value
            End Set
        End Property

        Public Property sErtRelacio() As String
            Get
                Return msErtRelacio
            End Get
            Set(ByVal value As String)
                msErtRelacio = value
            End Set
        End Property

        Public Property sTC() As String
            Get
                Return msTranzakcioKod
            End Get
            Set(ByVal value As String)
                msTranzakcioKod = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the same set that hAlapszolgaltatas returns, in its string form.
        ''' </summary>
        Public Property sAlapszolgaltatas() As String
            Get
                Return mshAlapszolgaltatas.ErtekStr
            End Get
            Set(ByVal value As String)
                ' Setting replaces the whole content, and repeated elements are kept once.
                mshAlapszolgaltatas.ErtekStr = value
            End Set
        End Property

        ''' <summary>
        ''' The default extra service set has no set-valued property, so this string form is the
        ''' only way to read or change it.
        ''' </summary>
        Public Property sAlapertKSz() As String
            Get
                Return mshAlapertKSz.ErtekStr
            End Get
            Set(ByVal value As String)
                mshAlapertKSz.ErtekStr = value
            End Set
        End Property

        Public Property bEgyebParamAlapjanCsomag() As Boolean
            Get
                Return mbCsomag
            End Get
            Set(ByVal value As Boolean)
                mbCsomag = value
            End Set
        End Property

        Public Property bTetelesLeolvasas() As Boolean
            Get
                Return mbTeteles
            End Get
            Set(ByVal value As Boolean)
                mbTeteles = value
            End Set
        End Property

        Public Property dUVOsszeg() As Decimal
            Get
                Return mdUVOsszeg
            End Get
            Set(ByVal value As Decimal)
                mdUVOsszeg = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by msCimIr, so it reads "0000" until set. It is separate from sCimzettIrszam,
        ''' which reads Nothing until set.
        ''' </summary>
        Public Property sCimzettIrany() As String
            Get
                Return msCimIr
            End Get
            Set(ByVal value As String)
                msCimIr = value
            End Set
        End Property

        Public Property sCimzettIrszam() As String
            Get
                Return msCimzettIrszam
            End Get
            Set(ByVal value As String)
                msCimzettIrszam = value
            End Set
        End Property

        Public Property sTipus() As String
            Get
                Return msTipus
            End Get
            Set(ByVal value As String)
                msTipus = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike sEgyediID, the parts are separated by a space, so TC "X" and identifier "123"
        ''' give "X 123".
        ''' </summary>
        Public ReadOnly Property sFormaz() As String
            Get
                ' A Nothing transaction code still leaves the leading space.
                Return sTC & " " & sAzonosito
            End Get
        End Property

        Public Property sSzallitmanyAzonosito() As String
            Get
                Return msSzallitmanyAzonosito
            End Get
            Set(ByVal value As String)
                msSzallitmanyAzonosito = value
            End Set
        End Property

        ''' <summary>
        ''' Placed between the transaction code and the identifier in sEgyediID, so a non-empty
        ''' sender changes that key.
        ''' </summary>
        Public Property sFeladoAzonosito() As String
            Get
                Return msFeladoAzonosito
            End Get
            Set(ByVal value As String)
                msFeladoAzonosito = value
            End Set
        End Property

        ''' <summary>
        ''' Appended last in sEgyediID.
        ''' </summary>
        Public Property sOrszagKod() As String
            Get
                Return msOrszagKod
            End Get
            Set(ByVal value As String)
                msOrszagKod = value
            End Set
        End Property

        ''' <summary>
        ''' The CDV and the country code are read from their fields directly, which gives the same
        ''' values as sCDV and sOrszagKod.
        ''' </summary>
        Public ReadOnly Property sEgyediID() As String
            Get
                ' Fields are joined with no separator, and unset ones add nothing. TC "X", an
                ' empty sender, identifier "123", CDV "4" and country "HU" give "X1234HU".
                Return sTC & msFeladoAzonosito & sAzonosito & msCDV & msOrszagKod
            End Get
        End Property

        ''' <summary>
        ''' Placed right after the identifier in sEgyediID, so changing the CDV changes that key.
        ''' </summary>
        Public Property sCDV() As String
            Get
                Return msCDV
            End Get
            Set(ByVal value As String)
                msCDV = value
            End Set
        End Property

    End Class

End Namespace
