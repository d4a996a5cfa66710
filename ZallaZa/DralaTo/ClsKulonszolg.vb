Imports ClsStr1
Imports ClsStr1.POB
Imports Cimiratkitolto.Model
Imports Cimiratkitolto.DataRepository

Namespace DralaTo
Public Class clsKulonszolg
    ' - A POB-ban csak azok a különszolgáltatások szerepelnek, amelyek valamely előre meghatározott szolgáltatási csoporthoz
    '   tartoznak (és ahhoz mindig tartoznak is). Van tehát egy meghatározott ilyen szolgáltatási csoport,
    '   melyhez a küld-doksi APG-jén található küldemény különszolgáltatásai tartoznak.
    ' - (Az mellett, hogy a különszolg-jaik alapján a csoportokat a POB meghatározza, az APG a felhasználóinak külön adja meg,
    '   hogy a csoportok melyike legyen alapértelmezett az APG-n, azaz a POB csak akkor gondoskodik a valamely csoporthoz tartozás
    '    "illetményként" jövő garantálásáról - előre meghatározott módon -, ha ez a jelzés megtörtént.)
    ' - Az egyes küldemény-különszolgonként azonban az is lehetséges - és a POB itt a csoportok meghatározasánál nem ad elő-írást -,
    '   hogy van a csoporthoz tartozó különszolg-k között olyan, amely a csoporttól "függetlenül", azaz csak "saját magában"
    '   kerül valamely APG-re, és ha a dokumentumon kiküldésre kerül, akkor azt elveszi a csoport tagjaitól. Ezért definiálható
    '   ilyen küldszolgon az "alapértelmezett értékű" különszolg.
    Private msKSzolgId As String    ' A különszolg azonositója
    Private msSzolgCsopKod As String ' a szolgáltatási csoport kódja
    Private msKSzolgKod As String   ' A különszolgáltatás kódja
    Private msNev As String         ' A különszolgáltatások megnevezése
    Private msGombNev As String     ' Gombnév
    'A kezelési mód jelentése:
    '0: normál mód,
    '1: lezárás szolgáltatás (GombNév)
    '2: GombNév,Érték
    '3: GombNév,Érték neme relációból
    '4: GombNév,Érték,Rovéb.Kód
    '5: GombNév,Érték neme relációból,Rovéb.Kód
    '101: saját (speciális) mód, nincs semmilyen adatot kérdeni. A megfelelő program a különszolg érzékelése alapján (és a küldemény típusából következően) dolgozik
    '102: végzi az átvételt
    Private miKezelesiMod As Short  'Különszolg.Kezelési mód azonosítója
    Private msErtRelacio As String  'Az érték relációjának definíciója ha KezModId>2
    Private msRovKod As String       'Ha KezModId>3, azt kell, hogy jelezze, hogy mely rovnévsz.kód adataival kapcsolatos a művelet
    ' Attribútumok
    Private moAlapErtKSz As clsKulonszolg 'Az alapértelmezett értékű különszolg
    Private mcolKizartKSz As colboKulonszolg  'A fel nem vehető különszolgáltatások
    Private mcolCsereKSz As colboKulonszolg   'A helyettesítő különszolgáltatások

    Property AFAKulcs As sclsAFAKulcs   ' Csak a modul különszolgokra állítódik be
    ' Used for XML Export only!!!!

    Public ReadOnly Property IsModulKulonszolg As Boolean
        Get
            ' In Visual Basic, Nothing equals "", so a service whose sTartKSz was never set does
            ' not count as a module service.
            Return msTartKSz <> ""
        End Get
    End Property

    Private mbAFAvaltozhat As Boolean     ' Modulszolgokra engedélyezi a küldeménytervezőben AFA típus választását. Nincs szerepe a módosításoknál.
    Property bAFAValtozhat As Boolean
        Get
            bAFAValtozhat = mbAFAvaltozhat
        End Get
        Set(value As Boolean)
            mbAFAvaltozhat = value
        End Set
    End Property

    Private msCimDijKisero As String    ' Modul különszolghoz használható címdijkísőszolg kódja. Ha van, akkor ez a PCS.Ta kód adattípus. Csak exporthoz
    Property sCimDijKisero As String
        Get
            sCimDijKisero = msCimDijKisero
        End Get
        Set(value As String)
            msCimDijKisero = value
        End Set
    End Property

    Private msTartKSz As String    ' Gombkulcs / melyik különszolg készlet tartalmazza (modul kulcsok esetén)
    Property sTartKSz As String
        Get
            sTartKSz = msTartKSz
        End Get
        Set(value As String)
            msTartKSz = value
        End Set
    End Property

    Public Property sKSzolgId As String
        Get
            ' A különszolg azonositója
            sKSzolgId = msKSzolgId
        End Get
        Set(value As String)
            msKSzolgId = value
        End Set
    End Property

    Public Property sSzolgCsopKod As String
        Get
            sSzolgCsopKod = msSzolgCsopKod
        End Get
        Set(value As String)
            msSzolgCsopKod = value
        End Set
    End Property

    Public Property sKSzolgKod As String
        Get
            sKSzolgKod = msKSzolgKod
        End Get
        Set(value As String)
            msKSzolgKod = value
        End Set
    End Property

    ' A különszolgáltatások megnevezése
    Public Property sNev As String
        Get
            sNev = msNev
        End Get
        Set(value As String)
            msNev = value
        End Set
    End Property

    ' Gombnév
    Public Property sGombNev As String
        Get
            sGombNev = msGombNev
        End Get
        Set(value As String)
            msGombNev = value
        End Set
    End Property

    ''' <summary>
    ''' The mode values are the ones listed above the field. They decide whether sErtRelacio (mode
    ''' above 2) and sRovKod (mode above 3) have meaning.
    ''' </summary>
    Public Property iKezelesiMod As Short
        Get
            iKezelesiMod = miKezelesiMod
        End Get
        Set(value As Short)
            miKezelesiMod = value
        End Set
    End Property
    Public Property sErtRelacio As String   ' Az érték relációjának definíciója ha KezModId>2
        Get
            sErtRelacio = msErtRelacio
        End Get
        Set(value As String)
            msErtRelacio = value
        End Set
    End Property
    Public Property sRovKod As String   ' Ha KezModId>3, azt kell, hogy jelezzem, hogy mely rovnévsz.kód adataival kapcsolatos a művelet
        Get
            sRovKod = msRovKod
        End Get
        Set(value As String)
            msRovKod = value
        End Set
    End Property

    Public Property AlapErtKSz As clsKulonszolg
        Get
            AlapErtKSz = moAlapErtKSz
        End Get
        Set(value As clsKulonszolg)
            moAlapErtKSz = value
        End Set
    End Property

    ''' <summary>
    ''' Collects the default-value chain, starting from this service's own default and following
    ''' each one's AlapErtKSz until it reaches Nothing. The result keeps the chain order and is
    ''' keyed by sKSzolgId.
    ''' </summary>
    Friend Function OsszesAlapErtKSz() As colboKulonszolg
        On Error GoTo HandlerDynamic
        Dim colAlapErtKSz As colboKulonszolg
        Dim objAlapErtKSz As clsKulonszolg
        colAlapErtKSz = New colboKulonszolg
        ' Gyűjti az összes alapértelmezett értékű különszolg-ot
        objAlapErtKSz = moAlapErtKSz
        While Not (objAlapErtKSz Is Nothing)
            colAlapErtKSz.Add(objAlapErtKSz, objAlapErtKSz.sKSzolgId)
            objAlapErtKSz = objAlapErtKSz.AlapErtKSz
        End While
        objAlapErtKSz = Nothing
        ' Callers get Nothing, not an empty collection, when the service has no default, so they
        ' must test for Nothing before use.
        If colAlapErtKSz.Count() = 0 Then
            colAlapErtKSz = Nothing
        End If
        OsszesAlapErtKSz = colAlapErtKSz
        ' Amennyiben priszcsekvensen nem törlődne a memóriaterületről
        colAlapErtKSz = Nothing
        Exit Function
HandlerDynamic:
        ' Any failure, including one from Add, is re-raised with the member name put before the
        ' original description.
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".OsszesAlapErtKSz }" & Err.Description)
    End Function

    Friend ReadOnly Property KizartKSzolgok() As colboKulonszolg
        Get
            On Error GoTo HandlerDynamic
            ' The stored collection itself is returned, so a caller that edits it changes this
            ' service's data. It is Nothing until SetKizartKSzolgok has been called.
            KizartKSzolgok = mcolKizartKSz
            Exit Property
HandlerDynamic:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".KizartKSzolgok }" & Err.Description)
        End Get
    End Property

    ''' <summary>
    ''' Only the reference is stored, so later changes to the passed collection also change this
    ''' service's excluded list.
    ''' </summary>
    Friend Sub SetKizartKSzolgok(ByVal colValue As colboKulonszolg)
        On Error GoTo HandlerDynamic
        mcolKizartKSz = colValue
        Exit Sub
HandlerDynamic:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetKizartKSzolgok }" & Err.Description)
    End Sub

    Friend ReadOnly Property CsereKSzolgok() As colboKulonszolg
        Get
            On Error GoTo HandlerDynamic
            ' The stored collection itself is returned. It is Nothing until SetCsereKSzolgok has
            ' been called.
            CsereKSzolgok = mcolCsereKSz
            Exit Property
HandlerDynamic:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".CsereKSzolgok }" & Err.Description)
        End Get
    End Property

    ''' <summary>
    ''' Only the reference is stored, so changes to the passed collection also change this service's
    ''' replacement list.
    ''' </summary>
    Friend Sub SetCsereKSzolgok(ByVal colValue As colboKulonszolg)
        On Error GoTo HandlerDynamic
        mcolCsereKSz = colValue
        Exit Sub
HandlerDynamic:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetCsereKSzolgok }" & Err.Description)
    End Sub

    Public Function GetParam(sNev As String) As String

        ' Resume Next is what lets a missing key fall through to the general lookup rather than
        ' stop the method.
        On Error Resume Next
        ' The setting is looked up under the key "#id#group#name", e.g. "#12#A#X" for id 12, group
        ' A and name X. If that key is missing, the general entry "#12##X" with an empty group is
        ' read instead.
        GetParam = CType(clsPOBGlobal.gsocolSzolgParam.Item("#" & msKSzolgId & "#" & msSzolgCsopKod & "#" & sNev), sclsSzolgParam).sParErtek
        If Err.Number <> 0 Then
            Err.Clear()
            GetParam = CType(clsPOBGlobal.gsocolSzolgParam.Item("#" & msKSzolgId & "##" & sNev), sclsSzolgParam).sParErtek
            ' When neither key exists, the exception with resource text 54 (name and id filled in)
            ' goes to the handler below. The handler re-raises it with the method name added to
            ' the description.
            If Err.Number <> 0 Then
                On Error GoTo HandlerDynamic
                Throw New Exception($"{String.Format(clsResManager.GetString(54L), sNev, msKSzolgId)}")
                Exit Function
HandlerDynamic:
                Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".GetParam" & Err.Description)
            End If
        End If

    End Function

End Class
End Namespace
