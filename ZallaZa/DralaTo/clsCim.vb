' Models a postal address made of name, organisation, country, postal code object, settlement,
' street with its public-space type, house number, free-form text, contact details and a partner
' code. Most members are plain stored properties. The logic sits in sTeljesCim, which assembles a
' one-line address, and in SetIranyitoszam, which looks up a postal code and fills the settlement
' from it. The postal code object is state shared between them: sIranyitoszam, sIrsz and
' sTeljesCim read it, while SetIranyitoszam and RemoveIranyitoszam replace or clear it.
Namespace DralaTo
Public Class clsCim

    Private msNev As String
    Private msSzervezet As String
    Private msoOrszag As ClsStr1.sclsOrszag
    Private msoIranyitoSzam As ClsStr1.sclsIranyitoszam
    Private msTelepules As String
    Private msUtca As String
    Private moPostahely As ClsStr1.sclsPostahely
    ''' <summary>
    ''' Cached post office collection. The shown code only ever resets it to Nothing, and does so
    ''' when a looked-up postal code replaces the current one.
    ''' </summary>
    Private mcolPostahely As ClsStr1.POB.colBase ' colboPostahely
    Private msTelefon As String
    Private msFax As String
    Private msEmail As String
    Private msPartnerKod As String
    Private miEE As Integer
    Private msKozteruletTipusa As String
    Private msHazszam As String
    Private msCim As String

    Public Property Orszag() As ClsStr1.sclsOrszag
        Get
            Orszag = msoOrszag
        End Get
        Set(ByVal Value As ClsStr1.sclsOrszag)
            msoOrszag = Value
        End Set
    End Property

    Public Property iEE() As Integer
        Get
            iEE = miEE
        End Get
        Set(ByVal Value As Integer)
            miEE = Value
        End Set
    End Property

    Public Property sTelefon() As String
        Get
            sTelefon = msTelefon
        End Get
        Set(ByVal Value As String)
            msTelefon = Value
        End Set
    End Property

    Public Property sFax() As String
        Get
            sFax = msFax
        End Get
        Set(ByVal Value As String)
            msFax = Value
        End Set
    End Property

    Public Property sEmail() As String
        Get
            sEmail = msEmail
        End Get
        Set(ByVal Value As String)
            msEmail = Value
        End Set
    End Property

    Public Property sPartnerKod() As String
        Get
            sPartnerKod = msPartnerKod
        End Get
        Set(ByVal Value As String)
            msPartnerKod = Value
        End Set
    End Property

    Public Property KozteruletTipusa() As String
        Get
            KozteruletTipusa = msKozteruletTipusa
        End Get
        Set(ByVal Value As String)
            msKozteruletTipusa = Value
        End Set
    End Property

    Public Property Hazszam() As String
        Get
            Hazszam = msHazszam
        End Get
        Set
            msHazszam = Value
        End Set
    End Property

    Public Property Utca() As String
        Get
            Utca = msUtca
        End Get
        Set(ByVal Value As String)
            msUtca = Value
        End Set
    End Property

    Public Property Telepules() As String
        Get
            Telepules = msTelepules
        End Get
        Set(ByVal Value As String)
            msTelepules = Value
        End Set
    End Property

    Public Property Cim() As String
        Get
            Cim = msCim
        End Get
        Set
            msCim = Value
        End Set
    End Property

    Public ReadOnly Property sIranyitoszam() As String
        Get
            If msoIranyitoSzam Is Nothing Then
                sIranyitoszam = ""
            Else
                sIranyitoszam = msoIranyitoSzam.sIrsz
            End If
        End Get
    End Property

    Public Property Iranyitoszam() As ClsStr1.sclsIranyitoszam
        Get
            Iranyitoszam = msoIranyitoSzam
        End Get
        Set
            msoIranyitoSzam = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives the same result as sIranyitoszam, but any exception raised while reading the code is
    ''' swallowed and yields an empty string.
    ''' </summary>
    Public ReadOnly Property sIrsz() As String
        Get
            sIrsz = ""
            Try
                If Not msoIranyitoSzam Is Nothing Then
                    sIrsz = msoIranyitoSzam.sIrsz
                End If
            Catch ex As Exception

            End Try
        End Get
    End Property

    Public Property Nev() As String
        Get
            Nev = msNev
        End Get
        Set(ByVal Value As String)
            msNev = Value
        End Set
    End Property

    Public Property Szervezet() As String
        Get
            Szervezet = msSzervezet
        End Get
        Set(ByVal Value As String)
            msSzervezet = Value
        End Set
    End Property

    ''' <summary>
    ''' Joins postal code, settlement, street, public-space type, house number and the free-form Cim
    ''' text in that order. The first four are each followed by a space, and empty or Nothing parts
    ''' are skipped. The public-space type is dropped when the street is empty. House number and Cim
    ''' are joined without a separator, so "12" and "A" give "12A".
    ''' </summary>
    Public ReadOnly Property sTeljesCim() As String
        Get
            sTeljesCim = ""
            Dim sCim As String = ""
            Dim bVanIrsz As Boolean = False
            If msoIranyitoSzam IsNot Nothing Then
                sCim = msoIranyitoSzam.sIrsz & " "
                bVanIrsz = True
            End If
            If msTelepules <> "" Then
                sCim = sCim & msTelepules & " "
                bVanIrsz = True
            End If
            If msKozteruletTipusa = "" Then
                If msUtca <> "" Then
                    sCim = sCim & msUtca & " "
                    bVanIrsz = False
                End If
            Else
                If msUtca <> "" Then
                    sCim = sCim & msUtca & " " & msKozteruletTipusa & " "
                    bVanIrsz = False
                End If
            End If
            If msHazszam <> "" Then
                sCim = sCim & msHazszam
            End If
            If msCim <> "" Then
                sCim = sCim & msCim
            End If
            ' bVanIrsz is true only when a postal code or settlement was added and no street came
            ' after them, so only then is the trailing space removed. Postal code "1234" with
            ' settlement "Town" gives "1234 Town". Adding street "Main" with no house number
            ' leaves "1234 Town Main " with its space.
            If bVanIrsz AndAlso Right(sCim, 1) = " " Then
                sCim = Left(sCim, Len(sCim) - 1)
            End If
            sTeljesCim = sCim
        End Get
    End Property

    Public Property Postahely() As ClsStr1.sclsPostahely
        Get
            Postahely = moPostahely
        End Get
        Set(ByVal value As ClsStr1.sclsPostahely)
            moPostahely = value
        End Set
    End Property


    ''' <summary>
    ''' Afterwards sIranyitoszam and sIrsz return an empty string and sTeljesCim omits the code;
    ''' Telepules keeps its value.
    ''' </summary>
    Public Sub RemoveIranyitoszam()
        msoIranyitoSzam = Nothing
    End Sub

    ''' <summary>
    ''' Returns an empty string on success, or the message from resource string 2 when the code is
    ''' not found. Errors raised during the lookup itself are re-raised with the class and method
    ''' name prefixed.
    ''' </summary>
    Public Function SetIranyitoszam(ByVal sIrSzam As String) As String
        On Error GoTo hnd

        Dim sRetStr As String = ""
        Dim osIraSz As ClsStr1.sclsIranyitoszam
        SetIranyitoszam = ""

        ' The value "K", or any address with a country set, is stored as given without a lookup.
        ' In that case Telepules and the post office cache are left unchanged.
        If (sIrSzam = "K") Or (Not Me.msoOrszag Is Nothing) Then
            osIraSz = New ClsStr1.sclsIranyitoszam
            osIraSz.sIrsz = sIrSzam
            msoIranyitoSzam = osIraSz
            Exit Function
        End If

        osIraSz = New ClsStr1.sclsIranyitoszam
        osIraSz.sIrsz = sIrSzam

        ' A failed lookup leaves the existing postal code and settlement in place and only reports
        ' the message.
        If Not osIraSz.Retrieve(True) Then
            sRetStr = String.Format(clsResManager.GetString(2), sIrSzam)
        Else
            Dim sEgyezoE As String

            If msoIranyitoSzam Is Nothing Then
                sEgyezoE = ""
            Else
                sEgyezoE = msoIranyitoSzam.sIrsz
            End If

            ' The settlement always follows the looked-up postal code, overwriting any Telepules
            ' set earlier.
            msTelepules = osIraSz.sHelyseg
            msoIranyitoSzam = osIraSz

            If Not mcolPostahely Is Nothing Then
                mcolPostahely = Nothing
            End If

        End If

        osIraSz = Nothing
        SetIranyitoszam = sRetStr
        Exit Function
hnd:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetIranyitoSzam }" & Err.Description)
    End Function

End Class
End Namespace
