' Models a requested postal service and the special services attached to it, each holding a fee
' that is rounded when set through its property. clsIgenybevettSzolg is the base for a requested
' service: Init resolves the base service, its variant and an optional condition, AlapdijSzamitas
' is meant to fill Alapdij, and FizdijSzamitas copies that into the payable amounts.
' clsIgKulonSzolg is the base for a special service that points back to its requested service
' through IgSzolg. Its subclasses read fee factors from that service through DijTenyezo, look up a
' fee with clsPBFGlobal.KulonszolgDij and store the result in Dij. Base members that throw
' resource message 12 must be overridden before they are called.
Imports ClsStr1
Imports Cimiratkitolto.DataRepository
Imports Cimiratkitolto.Model

Namespace DralaTo

''' <summary>
''' Base for one requested service; most calculation members throw here, so only subclasses that
''' override them can be used for pricing.
''' </summary>
Public Class clsIgenybevettSzolg

    ''' <summary>
    ''' Selects which fee factor DijTenyezo returns. Members without a value count up from 0, so
    ''' dtRelacio is 9 and dtKedvezmenyNelkuliAlapdij is 38. Inserting a member shifts every later
    ''' value, but not the two fixed ones at 998 and 999.
    ''' </summary>
    Public Enum EDijTenyezo
        dtViszonylat = 0
        dtBizTipus
        dtKedv
        dtMeret
        dtKezbHely
        dtKezbIdo
        dtSuly
        dtOsszeg
        dtSzallMod
        dtRelacio
        dtAlapdij
        dtTeljesDij
        dtDarab
        dtKotegSuly
        dtKotegDarab
        dtKotegSzam
        dtVakIras
        dtEloreBermentOsszeg
        dtBermentMod
        dtKezbModja
        dtDijhitelesFelado
        dtSzavakSzama
        dtKezbIdeje
        dtTovabbitasModja
        dtOldalakSzama
        dtTipus
        dtFelvIdopont
        dtFelvNap
        dtPhElsztipus
        dtPhSorKivKezb
        dtErtekHatar
        dtSulyHatar
        dtTavolsag
        dtCimzettIrsz
        dtCimzettOrsz
        dtOrzIdo
        dtSulyHatarTomeges
        dtDijTipus
        dtKedvezmenyNelkuliAlapdij
        dtFizDij = 998
        dtPostaiTermek = 999
    End Enum

    Private mdAlapdij As Decimal = 0
    Private mdFizAlapdij As Decimal = 0
    Private mdFizDij As Decimal = 0
    Private moAlapSzolg As clsAlapszolg
    Private moPostaiTermek As clsPostaiTermek
    Private moValtozat As clsSzolgValtozat
    Private moFeltetel As clsFeltetel
    Private moAzonosito As ImpErt.clsLeolvasottObjektum
    Private mbKellFeltetel As Boolean
    ''' <summary>
    ''' Set to the current time when the object is created, not when Init runs.
    ''' </summary>
    Protected mdtRogzitesKezdetenekIdopontja As Date = Now
    ''' <summary>
    ''' Payment mode copied from the agreement by SetMegallapodasFuggoAdatok.
    ''' </summary>
    Private msJegyzekFizetesiMod As String

    Public Overridable Property AlapSzolg As clsAlapszolg
        Get
            Return moAlapSzolg
        End Get
        Set(ByVal value As clsAlapszolg)
            moAlapSzolg = value
        End Set
    End Property

    Public Overridable Property PTermek As clsPostaiTermek
        Get
            Return moPostaiTermek
        End Get
        Set(ByVal value As clsPostaiTermek)
            moPostaiTermek = value
        End Set
    End Property

    ''' <summary>
    ''' Needs AlapSzolg to be set, because it reads the handling mode straight from the base
    ''' service.
    ''' </summary>
    Public Overridable ReadOnly Property KezelesiMod As Short
        Get
            Return moAlapSzolg.iKezelesiMod
        End Get
    End Property

    Public Property Alapdij As Decimal
        Get
            Return mdAlapdij
        End Get
        Set(ByVal value As Decimal)
            mdAlapdij = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same stored value as Alapdij, with no extra fees added at this level.
    ''' </summary>
    Public ReadOnly Property TeljesDij As Decimal
        Get
            Return mdAlapdij
        End Get
    End Property

    Public Overridable Property FizAlapdij As Decimal
        Get
            Return mdFizAlapdij
        End Get
        Set(ByVal value As Decimal)
            ' Rounded on every assignment through the property, so the stored value may differ
            ' from the one passed in.
            mdFizAlapdij = clsPBFGlobal.VegosszegKerekit(value)
        End Set
    End Property

    Public Overridable Property FizDij As Decimal
        Get
            Return mdFizDij
        End Get
        Set(ByVal value As Decimal)
            mdFizDij = clsPBFGlobal.VegosszegKerekit(value)
        End Set
    End Property

    Public Overridable Property SzolgValtozat As clsSzolgValtozat
        Get
            Return moValtozat
        End Get
        Set(ByVal value As clsSzolgValtozat)
            moValtozat = value
        End Set
    End Property

    Friend Property Feltetel As clsFeltetel
        Get
            Return moFeltetel
        End Get
        Set(ByVal value As clsFeltetel)
            moFeltetel = value
        End Set
    End Property

    Public Overridable ReadOnly Property LeolvasottAzonosito As ImpErt.clsLeolvasottObjektum
        Get
            Return moAzonosito
        End Get
    End Property

    ''' <summary>
    ''' Overridable entry points that throw resource message 12 here, so a subclass must override
    ''' each one it uses.
    ''' </summary>
    Public Overridable Function Initialize(Optional ByVal vsSzolgId As String = "") As String
        Throw New Exception(clsResManager.GetString(12))
    End Function

    Public Overridable Function SetAzonosito(ByVal vsAzonosito As String, Optional ByVal bModValtozat As Boolean = True, Optional ByVal vbVisszaallit As Boolean = False, Optional ByVal vbAdatRogz As Boolean = False, Optional ByVal vbKellUKEllenorzes As Boolean = True, Optional ByVal bKezbesitesbol As Boolean = False) As String
        Throw New Exception(clsResManager.GetString(12))
    End Function

    Public Overridable Function AlapdijSzamitas() As String
        Throw New Exception(clsResManager.GetString(12))
    End Function

    Public Overridable Function UzletiAdatok() As List(Of sclsBase)
        Throw New Exception(clsResManager.GetString(12))
    End Function

    Public Overridable Function KonyvelesiAdatok() As List(Of sclsBase)
        Throw New Exception(clsResManager.GetString(12))
    End Function

    Public Overridable Function SzamlaTetelek()
        Throw New Exception(clsResManager.GetString(12))
    End Function

    Friend Overridable Sub PostaiTermek()
        Throw New Exception(clsResManager.GetString(12))
    End Sub

    Public Overridable Sub Done()
    End Sub

    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so VegosszegKerekit is not
    ''' applied. For example, an Alapdij of 1234.5 gives a FizAlapdij and FizDij of 1234.5. An empty
    ''' string return means success.
    ''' </summary>
    Public Overridable Function FizdijSzamitas(Optional ByVal vbPortohoz As Boolean = False) As String
        On Error GoTo L0

        mdFizAlapdij = mdAlapdij
        mdFizDij = mdFizAlapdij
        Return ""

L0:
        ' Adds the type name and method to the error description, so repeated re-raises build a
        ' readable call path.
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".FizdijSzamitas } " & Err.Description)
        Exit Function
    End Function

    ''' <summary>
    ''' A supplied base-service object takes priority over the id. In that case the variant is
    ''' fetched only if none is set yet, but with an id it is always fetched again.
    ''' </summary>
    Friend Overridable Sub Init(Optional ByVal vsSzolgId As String = "", Optional ByVal voAlapSzolg As clsAlapszolg = Nothing, Optional ByVal vbKellFeltetel As Boolean = True)
        On Error GoTo L0

        If voAlapSzolg IsNot Nothing Then
            moAlapSzolg = voAlapSzolg
            If moValtozat Is Nothing Then
                moValtozat = clsPBFGlobal.GetSzolgValtozat(moAlapSzolg.sSzolgId, "")
            End If
        ElseIf vsSzolgId <> "" Then
            ' The collection lookup is guarded on its own, so an unknown id becomes resource
            ' message 15 formatted with that id instead of a raw lookup error.
            On Error Resume Next
            moAlapSzolg = clsPBFGlobal.gcolAlapSzolgok(vsSzolgId)
            If Err.Number <> 0 Then
                Err.Clear()
                On Error GoTo L0
                Throw New Exception(String.Format(clsResManager.GetString(15), vsSzolgId))
            End If
            On Error GoTo L0
            moValtozat = clsPBFGlobal.GetSzolgValtozat(vsSzolgId, "")
        End If

        mbKellFeltetel = vbKellFeltetel
        ' Needs a base service by this point. If neither argument gave one and none was set
        ' before, reading sSzolgId fails and the handler below runs.
        If vbKellFeltetel = True Then
            moFeltetel = New clsFeltetel
            If moFeltetel.SetSzolgId(moAlapSzolg.sSzolgId) = False Then
                ' An id the condition does not accept leaves Feltetel as Nothing, which later
                ' checks treat as no restriction.
                moFeltetel = Nothing
            End If
        End If

        Exit Sub
L0:
        ' Clears any half-built condition before re-raising, so a failed Init never leaves a stale
        ' Feltetel.
        moFeltetel = Nothing
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Init } " & Err.Description)

    End Sub

    ''' <summary>
    ''' At this level only dtPostaiTermek returns a value: the product id, or an empty string
    ''' without a product. Every other factor returns an empty string unless a subclass overrides
    ''' this.
    ''' </summary>
    Public Overridable Function DijTenyezo(Optional ByVal eTenyezo As EDijTenyezo = EDijTenyezo.dtViszonylat) As String

        Select Case eTenyezo
            Case EDijTenyezo.dtPostaiTermek
                If moPostaiTermek IsNot Nothing Then
                    DijTenyezo = moPostaiTermek.sPTermekId
                Else
                    DijTenyezo = ""
                End If
            Case Else
                DijTenyezo = ""
        End Select
    End Function

    Public Overridable Function Igenybeveheto() As String
        Igenybeveheto = ""
    End Function

    Protected oMegallapodas As sclsMegallapodas

    Public Function isMegallapodasTechnikai() As Boolean

    End Function

    ''' <summary>
    ''' True only with an agreement whose customer id starts with "99999" and whose agreement id
    ''' starts with "9999", and where isMegallapodasTechnikai is False. A shorter id returns a
    ''' shorter prefix from Mid and so does not match.
    ''' </summary>
    Public Function isMegallapodasPostaSzolgalati() As Boolean

        If oMegallapodas IsNot Nothing Then
            Return (Mid(oMegallapodas.sUgyfelId, 1, 5) = "99999" AndAlso Mid(oMegallapodas.sMegallId, 1, 4) = "9999") And isMegallapodasTechnikai() = False
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' A Nothing argument keeps the previous agreement and payment mode. The result is an empty
    ''' string in both cases.
    ''' </summary>
    Public Overridable Function SetMegallapodasFuggoAdatok(xoMegallapodas As sclsMegallapodas) As String

        If xoMegallapodas IsNot Nothing Then
            msJegyzekFizetesiMod = xoMegallapodas.sFizMod
            oMegallapodas = xoMegallapodas
        End If

        Return ""

    End Function

End Class

''' <summary>
''' Base for a special service attached to a requested service. KulonSzolg and IgSzolg must be set
''' before fee or check methods run.
''' </summary>
Public Class clsIgKulonSzolg

    Private meIgTipus As EKSzIgTipus

    Public Enum EKSzIgTipus
        itAzonosito = 1
        itValtozat
        itValasztott
        itTrigger
    End Enum

    Private mdDij As Decimal = 0
    Private mdFizDij As Decimal = 0
    Private moKulonSzolg As clsKulonszolg
    Private moIgSzolg As clsKSZIgSzolg
    Private msEgyseg As String
    Private msErtek As String
    Private msTomegesKszKedvezmenyDarab As String
    Private msTartalmazottKSz As String

    Const csIgKSz = "IgKSz"
    Const csKSzogId = "KSzogId"
    Const csIgTipus = "IgTipus"
    Const csDij = "Dij"
    Const csFizDij = "FizDij"
    Const csErtek = "Ertek"
    Const csEgyseg = "Egyseg"
    Const csKSzDarab = "KSzDarab"
    Const csTartKSZ = "TartKSZ"

    Public Property sTartalmazottKSz() As String
        Get
            sTartalmazottKSz = msTartalmazottKSz
        End Get
        Set(ByVal value As String)
            msTartalmazottKSz = value
        End Set
    End Property

    ''' <summary>
    ''' True when the special service lists contained special services. Needs KulonSzolg to be set.
    ''' </summary>
    Public ReadOnly Property IsModulKulonszolg() As Boolean
        Get
            IsModulKulonszolg = KulonSzolg.sTartKSz <> ""
        End Get
    End Property

    ''' <summary>
    ''' Quantity passed to the fee lookup. It reads "1" until a numeric value is stored.
    ''' </summary>
    Public Property TomegesKszKedvezmenyDarab() As String
        Get
            If msTomegesKszKedvezmenyDarab = "" Then
                Return "1"
            Else
                Return msTomegesKszKedvezmenyDarab
            End If
        End Get
        Set(ByVal value As String)
            ' A non-numeric value, including an empty string, is ignored and the previous quantity
            ' stays. For example, setting "3" and then "abc" still reads "3".
            If IsNumeric(value) Then
                msTomegesKszKedvezmenyDarab = value
            Else
                Return
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property KSzDijKod() As String
        Get
            Throw New Exception(clsResManager.GetString(12))
        End Get
    End Property

    ''' <summary>
    ''' Throws resource message 15 with the special service id; subclasses that expose an amount
    ''' override it.
    ''' </summary>
    Public Overridable ReadOnly Property Osszeg() As Decimal
        Get
            Throw New Exception(String.Format(clsResManager.GetString(15), KulonSzolg.sKSzolgId))
        End Get
    End Property

    Public Overridable Property sErtek() As String
        Get
            Return msErtek
        End Get
        Set(ByVal value As String)
            msErtek = value
        End Set
    End Property

    Public Overridable Property sEgyseg() As String
        Get
            Return msEgyseg
        End Get
        Set(ByVal value As String)
            msEgyseg = value
        End Set
    End Property

    Friend Property eIgTipus() As EKSzIgTipus
        Get
            Return meIgTipus
        End Get
        Set(ByVal value As EKSzIgTipus)
            meIgTipus = value
        End Set
    End Property

    Public Overridable Property FizDij() As Decimal
        Get
            Return mdFizDij
        End Get
        Set(ByVal value As Decimal)
            mdFizDij = clsPBFGlobal.VegosszegKerekit(value)
        End Set
    End Property

    Public Overridable Property Dij() As Decimal
        Get
            Return mdDij
        End Get
        Set(ByVal value As Decimal)
            ' Rounded through VegosszegKerekit, as is FizDij, so subclasses that assign MyBase.Dij
            ' store the rounded fee.
            mdDij = clsPBFGlobal.VegosszegKerekit(value)
        End Set
    End Property

    Public Overridable Property KulonSzolg As clsKulonszolg
        Get
            Return moKulonSzolg
        End Get
        Set(ByVal value As clsKulonszolg)
            On Error GoTo L0
            moKulonSzolg = value
            Exit Property
L0:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Set_KulonSzolg } " & Err.Description)
        End Set
    End Property

    Friend Property IgSzolg() As clsKSZIgSzolg
        Get
            Return moIgSzolg
        End Get
        Set(ByVal value As clsKSZIgSzolg)
            On Error GoTo L0
            moIgSzolg = value
            Exit Property
L0:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Set_IgSzolg } " & Err.Description)
        End Set
    End Property

    ''' <summary>
    ''' Needs KulonSzolg to be set, because it reads the handling mode from it.
    ''' </summary>
    Public Overridable ReadOnly Property KezelesiMod() As Short
        Get
            Return moKulonSzolg.iKezelesiMod
        End Get
    End Property

    Public Overridable Function DijSzamitas() As Boolean
        Throw New Exception(clsResManager.GetString(12))
    End Function

    Public Sub New()
    End Sub

    Public Overridable Function Igenybevesz() As String
        Igenybevesz = ""
    End Function

    Public Overridable Function Igenybeveheto() As Boolean
        Dim dHaladasiErtek As Decimal = 0
        Dim dSuly As Decimal = 0

        ' Checks with zero value and zero weight. Needs IgSzolg to be set. Init leaves Feltetel
        ' Nothing when no condition is required or the id is not accepted; then nothing restricts it.
        If moIgSzolg.Feltetel Is Nothing Then
            Return True
        End If
        Return moIgSzolg.Feltetel.Check(KulonSzolg.sKSzolgId, dHaladasiErtek, dSuly)

    End Function

End Class

''' <summary>
''' Special service whose fee is zero with no lookup.
''' </summary>
Public Class clsKszAlapcsomag : Inherits clsIgKulonSzolg

    Const csParent = "Parent"

    Public Sub New()
        MyBase.New()

    End Sub

    Public Overrides Function DijSzamitas() As Boolean
        Try
            MyBase.Dij = 0
            Return True
        Catch cPBE As Exception
            ' Keeps the inner message and prefixes the type and method names, matching the
            ' call-path style of the Err.Raise handlers.
            Throw New Exception(Me.GetType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "} " & cPBE.Message)
        End Try

    End Function
End Class

''' <summary>
''' Special service priced by group code, the requesting service's relation factor and its own id.
''' </summary>
Public Class clsKszCserecsomag : Inherits clsIgKulonSzolg

    Const csParent = "Parent"

    Public Sub New()
        MyBase.New()

    End Sub

    Public Overrides Function DijSzamitas() As Boolean
        Try
            Dim loKSZDij As New sclsKulonszolgDij
            Dim lbOK As Boolean
            Dim ldTeljesDij As Decimal

            With loKSZDij
                .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                ' Reads the relation through the owning service's DijTenyezo, so the result
                ' depends on that subclass's override; the base version returns an empty string
                ' here.
                .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                .sSzolg = KulonSzolg.sKSzolgId
            End With
            lbOK = clsPBFGlobal.KulonszolgDij(Me, loKSZDij, ldTeljesDij, 0, 0, 0)
            loKSZDij = Nothing
            ' A failed lookup stores a zero fee and returns False, so callers can tell a missing
            ' price from a real zero fee.
            If lbOK Then
                MyBase.Dij = ldTeljesDij
            Else
                MyBase.Dij = 0
            End If
            Return lbOK
        Catch cPBE As Exception
            Throw New Exception(Me.GetType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "} " & cPBE.Message)
        End Try
    End Function

End Class

''' <summary>
''' Special service whose price depends on a delivery channel chosen with SetCsatorna.
''' </summary>
Public Class clsKSzEFFC : Inherits clsIgKulonSzolg

    Const csKSzEFFC = "KSzEFFC"
    Const csTomeges = "Tomeges"
    Const csEMail = "EMail"
    Const csKorzet = "Korzet"
    Const csTelefon = "Telefon"
    Const csParent = "Parent"

    Private msCsatorna As String
    Private mdErtekHatar As Decimal = 0

    ''' <summary>
    ''' Returns the stored channel letter, which is Nothing until SetCsatorna succeeds.
    ''' </summary>
    Friend Function GetTarolCsatorna() As String

        Return msCsatorna

    End Function

    ''' <summary>
    ''' Channel 1 stores "E" and channel 2 stores "T"; both return an empty string. Any other value
    ''' returns resource message 120 and keeps the previous channel.
    ''' </summary>
    Friend Function SetCsatorna(ByVal iCsatorna As Integer) As String
        Select Case iCsatorna
            Case 1
                msCsatorna = "E"
                Return ""
            Case 2
                msCsatorna = "T"
                Return ""
            Case Else
                Return clsResManager.GetString(120)
        End Select
    End Function

    ''' <summary>
    ''' Builds a fixed-width key: the special service id padded right to 5 characters, the base
    ''' service id padded left to 9, and a 5-character channel tag. For ids "K1" and "A100" on
    ''' channel "T" the key is "K1   " + "     A100" + "SMS  ". Any channel other than "T", unset
    ''' included, gives the EMAIL tag.
    ''' </summary>
    Public Overrides ReadOnly Property KSzDijKod() As String
        Get
            If msCsatorna = "T" Then
                Return KulonSzolg.sKSzolgId.PadRight(5, " ") & IgSzolg.AlapSzolg.sSzolgId.PadLeft(9, " ") & "SMS  "
            Else
                Return KulonSzolg.sKSzolgId.PadRight(5, " ") & IgSzolg.AlapSzolg.sSzolgId.PadLeft(9, " ") & "EMAIL"
            End If
        End Get
    End Property


    Public Sub New()
        MyBase.New()

    End Sub

    Public Overrides Function DijSzamitas() As Boolean
        On Error GoTo L0

        Dim loKSZDij As New sclsKulonszolgDij()
        loKSZDij.sSzolg = KulonSzolg.sKSzolgId
        loKSZDij.sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
        ' Unlike clsKszCserecsomag, the lookup key also includes the viszonylat factor and the
        ' channel as document type.
        loKSZDij.sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
        loKSZDij.sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
        If msCsatorna = "T" Then
            loKSZDij.sBizTipus = "SMS"
        Else
            loKSZDij.sBizTipus = "EMAIL"
        End If
        ' The quantity is "1" unless a numeric bulk count was set.
        loKSZDij.sMenny = TomegesKszKedvezmenyDarab


        Dim ldTeljesDij As Decimal
        Dim lbOK As Boolean

        lbOK = clsPBFGlobal.KulonszolgDij(Me, loKSZDij, ldTeljesDij, 0, 0, 0)
        If lbOK Then
            MyBase.Dij = ldTeljesDij
        Else
            MyBase.Dij = 0
        End If
        loKSZDij = Nothing
        ' Returns True even when the lookup fails; the failure only shows as a zero Dij.
        Return True
L0:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijSzamitas } " & Err.Description)
        Return lbOK
    End Function

End Class

End Namespace
