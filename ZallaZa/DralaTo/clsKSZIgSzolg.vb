' Keeps the set of extra services requested for one service, keyed by service id in
' mcolIgenybevettKSz, and handles adding, removing and pricing them. UjKulonszolg first asks
' ValaszthatoKSzolgok_func whether the candidate is selectable. It then has UjKSzolg register the
' candidate and its defaults with Feltetel, record them in mcolPozTrigger and move the requested
' items they replace into mcolNegTrigger. Rollback uses those two collections to undo the last
' successful UjKulonszolg. For fees, KulondijSzamitas fills mdKulonDij and the items' Dij,
' FizdijSzamitas derives the payable FizDij values, and FizSzummaDij totals them into the base
' FizDij.
Imports ZallaZa.CommonLib

Namespace DralaTo
Public Class clsKSZIgSzolg
    Inherits clsIgenybevettSzolg
#Region "Private member variables for property accessors"

#Region "Nem publikus tagváltozók"
    ''' <summary>
    ''' Only stored and returned through store_K_FEL; no other member of this class reads it.
    ''' </summary>
    Private msSaveK_FEL As String
    ''' <summary>
    ''' When this is "M" no relation filtering happens in ValaszthatoKSzolgok_func, and a service
    ''' whose sErtRelacio is "M" passes under any relation.
    ''' </summary>
    Private msRelacio      As String = "M" '   vagy K v B
    ''' <summary>
    ''' Rebuilt from zero on every KulondijSzamitas call, so TeljesDij reflects the last calculation
    ''' only.
    ''' </summary>
    Private mdKulonDij As Decimal = 0
    ''' <summary>
    ''' Sum of the items' FizDij, written by FizSzummaDij and reset at the start of FizdijSzamitas.
    ''' </summary>
    Private mdFizKulonDij As Decimal
    ''' <summary>
    ''' Set only after a fully successful UjKulonszolg; Rollback does nothing while it is False and
    ''' clears it when done.
    ''' </summary>
    Private mbRollBack   As Boolean = False
    ''' <summary>
    ''' Services added by the latest UjKSzolg call for a service without IsModulKulonszolg; Rollback
    ''' unregisters and removes exactly these.
    ''' </summary>
    Private mcolPozTrigger As colboKulonszolg
    ''' <summary>
    ''' Requested items that the latest UjKSzolg removed because a newly added item lists them among
    ''' its CsereKSzolgok; Rollback puts them back.
    ''' </summary>
    Private mcolNegTrigger As colboIgKulonszolg
    ''' <summary>
    ''' The requested items themselves, keyed by KulonSzolg.sKSzolgId; every query, fee calculation
    ''' and trigger step reads this collection.
    ''' </summary>
    Private mcolIgenybevettKSz As colboIgKulonszolg = New colboIgKulonszolg()
    ''' <summary>
    ''' When True, KulonszolgTorol deletes an item even though a requested default depends on it;
    ''' this class only ever sets it False.
    ''' </summary>
    Private bEllenorzesNelkul As Boolean
#End Region


    ''' <summary>
    ''' Both trigger collections start empty so UjKSzolg and Rollback can clear and enumerate them
    ''' without null checks.
    ''' </summary>
    Sub New()
        Me.mcolPozTrigger = New colboKulonszolg
        Me.mcolNegTrigger = New colboIgKulonszolg
        Me.bEllenorzesNelkul = False
    End Sub

    Property store_K_FEL() As String
        Get
            Return Me.msSaveK_FEL
        End Get
        Set(ByVal svalue As String)
            Me.msSaveK_FEL = svalue
        End Set
    End Property

#End Region

    Public Overrides Sub Done()
        On Error GoTo hiba

        ' When the store is Nothing, there is nothing to detach.
        If mcolIgenybevettKSz Is Nothing Then
            Exit Sub
        End If

        ' Clears each item's IgSzolg back-reference to its owning service.
        For Each oIgKSzolg As clsIgKulonSzolg In mcolIgenybevettKSz.Values()
            oIgKSzolg.IgSzolg = Nothing
        Next

        Exit Sub
hiba:
        ' Every error handler in the class re-raises with the same number and source and prefixes
        ' the type and member name, so a nested failure carries the chain of calls in its
        ' description.
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Done }" & Err.Description)
    End Sub
    Overrides ReadOnly Property KezelesiMod() As Int16
        Get
            On Error GoTo hiba
            ' The result is the largest handling mode among the base service's iKezelesiMod and
            ' every requested item's KezelesiMod. For example, base 1 with items at 2 and 3 gives
            ' 3.
            Dim wKezMod As Int16 = 0

            If wKezMod = 0 Then
                wKezMod = MyBase.AlapSzolg.iKezelesiMod
                Dim oIgKSzolg As clsIgKulonSzolg

                For Each oIgKSzolg In mcolIgenybevettKSz.Values
                    wKezMod = System.Math.Max(wKezMod, oIgKSzolg.KezelesiMod)
                Next oIgKSzolg                      '   Kezelési mód lekérdezése vége
            End If
            KezelesiMod = wKezMod

            Exit Property
hiba:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".KezelesiMod }" & Err.Description)
        End Get
    End Property
    ''' <summary>
    ''' Feladás relációja. Ha nincs beállítva érték, akkor "M"
    ''' </summary>
    Property Relacio() As String
        Get
            Relacio = msRelacio
        End Get
        Set(ByVal Value As String)
            msRelacio = Value
        End Set
    End Property

    Friend ReadOnly Property Kulondij As Decimal
        Get
            Return mdKulonDij
        End Get
    End Property
    Friend ReadOnly Property TeljesDij() As Decimal
        Get
            On Error GoTo hiba
            ' Adds the base fee to the extra fee from the last KulondijSzamitas. For example,
            ' Alapdij 100 and mdKulonDij 35 give 135.
            Return MyBase.Alapdij + mdKulonDij
            Exit Property
hiba:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".TeljesDij }" & Err.Description)
        End Get
    End Property

    '--> Fiz. dij property-k
    Overridable ReadOnly Property FizKulonDij() As Decimal  'Bizt. kizárólag tarifaszint függő !!!
        Get
            ' Holds a value only after FizdijSzamitas or FizSzummaDij has run; before that it is
            ' the last total or zero.
            FizKulonDij = mdFizKulonDij
        End Get
    End Property

    Overridable ReadOnly Property IgenybevettKSzolgok() As colboIgKulonszolg
        Get
            On Error GoTo hiba
            ' A fresh collection is built, so adding to it or removing from it leaves
            ' mcolIgenybevettKSz unchanged.
            Dim wColBo As colboIgKulonszolg = New colboIgKulonszolg
            Dim oIgKSzolg As clsIgKulonSzolg

            For Each oIgKSzolg In mcolIgenybevettKSz.Values()
                wColBo.Add(oIgKSzolg, oIgKSzolg.KulonSzolg.sKSzolgId)
            Next oIgKSzolg
            IgenybevettKSzolgok = wColBo
            wColBo = Nothing

            Exit Property
hiba:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".IgenybevettKSzolgok }" & Err.Description)
        End Get
    End Property


    Default ReadOnly Property Item(ByVal sKSzolgId As String) As clsIgKulonSzolg
        Get
            ' Returns Nothing for an id that is not requested instead of raising, so callers must
            ' test the result.
            If mcolIgenybevettKSz.Eleme(sKSzolgId) Then   '   Eleme
                Item = mcolIgenybevettKSz.Item(sKSzolgId)
            Else
                Item = Nothing
            End If
        End Get
    End Property

    Function EltavolitKSzolgot(ByVal oKulonszolg As clsKulonszolg) As String
        ' Unlike KulonszolgTorol, there is no dependency or default-type check here. Both the
        ' store and Feltetel lose the id, and the result is always empty.
        mcolIgenybevettKSz.Remove(oKulonszolg.sKSzolgId)
        Feltetel.DelKulonszolg(oKulonszolg.sKSzolgId)

        EltavolitKSzolgot = ""
    End Function

    ''' <summary>
    ''' Removes the chosen and triggered services (ValasztottKSzolgok), as EltavolitKSzolgot does one
    ''' by one; the defaults stay.
    ''' </summary>
    Sub RemoveValasztottKSzolgok()
        ' Uses ValasztottKSzolgok with its default flags, so itValasztott and itTrigger items are
        ' removed while itAzonosito and itValtozat items stay. The list is taken before any
        ' removal starts.
        For Each oIgKSzolg As clsIgKulonSzolg In New List(Of clsIgKulonSzolg)(ValasztottKSzolgok().Values)
            EltavolitKSzolgot(oIgKSzolg.KulonSzolg)
        Next
    End Sub

    Public ReadOnly Property AlapertKSzolgok() As colboIgKulonszolg
        Get
            On Error GoTo hiba

            Dim oColBo As colboIgKulonszolg
            oColBo = New colboIgKulonszolg

            Dim oIgKSzolg As clsIgKulonSzolg

            For Each oIgKSzolg In mcolIgenybevettKSz.Values
                ' Only items added by Init, typed itAzonosito or itValtozat, count as defaults
                ' here.
                If oIgKSzolg.eIgTipus = clsIgKulonSzolg.EKSzIgTipus.itAzonosito Or oIgKSzolg.eIgTipus = clsIgKulonSzolg.EKSzIgTipus.itValtozat Then
                    oColBo.Add(oIgKSzolg, oIgKSzolg.KulonSzolg.sKSzolgId)

                End If
            Next oIgKSzolg

            AlapertKSzolgok = oColBo

            oColBo = Nothing

            Exit Property
hiba:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".AlapertKSzolgok }" & Err.Description)
        End Get
    End Property

    Public ReadOnly Property ValaszthatoKSzolgok() As colboKulonszolg
        Get
            On Error GoTo hiba

            ' No candidate is passed, so only the selectable list is produced and no error text is
            ' built.
            Return ValaszthatoKSzolgok_func(mcolIgenybevettKSz)

            Exit Property
hiba:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".ValaszthatoKSzolgok } " & Err.Description)

        End Get
    End Property
    ''' <summary>
    ''' Hook for subclasses. The base accepts every service, and the value is applied as the last
    ''' filter in ValaszthatoKSzolgok_func and in the swap step of OsszesValaszthatoKSzolgok.
    ''' </summary>
    Protected Overridable ReadOnly Property ValaszthatoKSzolg(ByVal oKulonszolg As clsKulonszolg) As Boolean
        Get
            Return True
        End Get
    End Property
    Overridable ReadOnly Property OsszesValaszthatoKSzolgok(Optional ByVal bAlapertCsere As Boolean = False) As colboKulonszolg
        Get
            On Error GoTo hiba

            Dim ocolAlapert As colboIgKulonszolg
            Dim oIgKSz As clsIgKulonSzolg
            Dim sHiba As String = ""
            Dim cbValasz1 As colboKulonszolg
            ' Selectability is computed as if only the defaults were requested, so services
            ' excluded only by chosen or triggered items still appear.
            ocolAlapert = Me.AlapertKSzolgok
            cbValasz1 = ValaszthatoKSzolgok_func(ocolAlapert, Nothing, sHiba)
            ' A default is listed again when any of its CsereKSzolgok is selectable. For example,
            ' if default D lists X as a swap and X is in cbValasz1, D is added too, subject to
            ' ValaszthatoKSzolg. The validation function drops D itself because it is already
            ' among the defaults.
            If bAlapertCsere Then
                For Each oIgKSz In ocolAlapert.Values
                    If cbValasz1.ElemeBarmely(oIgKSz.KulonSzolg.CsereKSzolgok) Then
                        If ValaszthatoKSzolg(oIgKSz.KulonSzolg) Then
                            cbValasz1.Add(oIgKSz.KulonSzolg, oIgKSz.KulonSzolg.sKSzolgId)
                        End If
                    End If
                Next
            End If
            ocolAlapert = Nothing
            Return cbValasz1
            Exit Property
hiba:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".OsszesValaszthatoKSzolgok } " & Err.Description)

        End Get
    End Property
    Overridable ReadOnly Property KizartKSzolgok() As colboKulonszolg
        Get
            On Error GoTo hiba

            Dim oColbo As colboKulonszolg = New colboKulonszolg
            Dim oIgKSz As clsIgKulonSzolg
            Dim oKSz As clsKulonszolg
            Dim oHal As clsHalmaz
            Dim lKSzolgId As String

            ' The result is the union of every requested item's KizartKSzolgok. Ids already
            ' collected are skipped, so each excluded service is stored once, taken from the first
            ' item that lists it.
            For Each oIgKSz In mcolIgenybevettKSz.Values
                oHal = New clsHalmaz
                oHal.Ismetleses = False
                For Each oKSz In oIgKSz.KulonSzolg.KizartKSzolgok.Values
                    If oColbo.Eleme(oKSz.sKSzolgId) Then
                        Continue For
                    End If
                    oHal.HozzaAdStr(oKSz.sKSzolgId)
                Next
                ' Ids are gathered into oHal first and added afterwards, so oColbo is not changed
                ' while the inner list is being enumerated.
                For Each lKSzolgId In oHal
                    oColbo.Add(oIgKSz.KulonSzolg.KizartKSzolgok.Item(lKSzolgId), lKSzolgId)
                Next
                oHal = Nothing

            Next

            KizartKSzolgok = oColbo

            oColbo = Nothing

            Exit Property
hiba:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".KizartKSzolgok } " & Err.Description)
        End Get
    End Property

    ReadOnly Property PozTriggerKSzolgok() As colBoKulonszolg
        Get
            ' Returns the field itself, so a caller that changes it changes what Rollback will
            ' undo.
            PozTriggerKSzolgok = mcolPozTrigger
        End Get
    End Property

    ReadOnly Property NegTriggerKSzolgok() As colBoIgKulonszolg
        Get
            ' Returns the field itself; Rollback re-adds whatever it holds.
            NegTriggerKSzolgok = mcolNegTrigger
        End Get
    End Property

    ''' <summary>
    ''' Selects items by type: itValasztott is always included, itTrigger only with bTriggered, and
    ''' itAzonosito or itValtozat only with bAlapert. With the defaults (True, False), chosen and
    ''' triggered items are returned and the defaults are not.
    ''' </summary>
    Function ValasztottKSzolgok(Optional ByVal bTriggered As Boolean = True, Optional ByVal bAlapert As Boolean = False) As colboIgKulonszolg
        On Error GoTo hiba

        Dim wColbo As New colboIgKulonszolg

        Dim oIgKSzolg As clsIgKulonSzolg
        For Each oIgKSzolg In mcolIgenybevettKSz.Values
            If oIgKSzolg.eIgTipus = clsIgKulonSzolg.EKSzIgTipus.itValasztott Or
               (oIgKSzolg.eIgTipus = clsIgKulonSzolg.EKSzIgTipus.itTrigger And bTriggered) Or
               ((oIgKSzolg.eIgTipus = clsIgKulonSzolg.EKSzIgTipus.itAzonosito Or oIgKSzolg.eIgTipus = clsIgKulonSzolg.EKSzIgTipus.itValtozat) And bAlapert) Then
                wColbo.Add(oIgKSzolg, oIgKSzolg.KulonSzolg.sKSzolgId)
            End If
        Next


        ValasztottKSzolgok = wColbo
        wColbo = Nothing

        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".ValasztottKSzolgok }" & Err.Description)
    End Function

    ''' <summary>
    ''' Removes from ocolValKSz, recursively, every service whose AlapErtKSz is the given id. For
    ''' example, if A is removed and B's AlapErtKSz is A, B goes too, then any C whose AlapErtKSz is
    ''' B.
    ''' </summary>
    Private Sub TorolValKsz(ByRef ocolValKSz As colboKulonszolg, ByVal sKSzolgId As String)
        Dim lAzon As String
        Dim oHal As clsHalmaz = New clsHalmaz
        oHal.Ismetleses = False
        ' Matching ids are collected first and removed afterwards, so the collection is not
        ' changed while it is enumerated. The recursion stops when no remaining service names the
        ' removed id.
        For Each oKSz As clsKulonszolg In ocolValKSz.Values
            If oKSz.AlapErtKSz IsNot Nothing Then
                lAzon = oKSz.sKSzolgId
                If oKSz.AlapErtKSz.sKSzolgId = sKSzolgId Then
                    oHal.HozzaAdStr(lAzon)
                End If
            End If

        Next
        For Each lAzon In oHal
            ocolValKSz.Remove(lAzon)
            TorolValKsz(ocolValKSz, lAzon)
        Next
        oHal = Nothing
    End Sub


    ''' <summary>
    ''' Csercét kizáró ÜK-ek esetén 'True'. Ilyen leszármazott osztály a leveleknél van jelenleg!
    ''' </summary>
    Protected Overridable ReadOnly Property IsCsereKizaras() As Boolean
        Get
            ' Base value False; when True, swap lists of chosen items exclude services just as
            ' KizartKSzolgok lists do.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Starts from the variant's offerable list and removes, in order: services already requested,
    ''' services not allowed for the current relation together with their dependents, services
    ''' excluded by a requested item, and services ValaszthatoKSzolg rejects. With a candidate that
    ''' does not survive, sHiba receives the first matching reason. SzolgValtozat must be set,
    ''' because the offerable list comes from it.
    ''' </summary>
    Private Function ValaszthatoKSzolgok_func(ByRef oIgKSzolgok As colboIgKulonszolg, Optional ByVal oKulonszolg As clsKulonszolg = Nothing, Optional ByRef sHiba As String = "") As colboKulonszolg
        On Error GoTo hiba

        Dim bCsereKizaras As Boolean = IsCsereKizaras
        Dim ColBo As colboKulonszolg
        Dim wColBo As colboKulonszolg
        Dim wColBoMindenkizar As colboKulonszolg
        Dim hal As clsHalmaz
        Dim oKulonSzg As clsKulonszolg
        Dim oIgKulonSzolg As clsIgKulonSzolg
        Dim sKSzolgId As String

        ColBo = SzolgValtozat.ValaszthatoKSz()

        hal = New clsHalmaz
        hal.Ismetleses = False
        hal.ErtekStr = ""

        ' hal is reused for each removal phase. Ids are collected first and removed afterwards, so
        ' wColBo is never changed while it is being enumerated.
        For Each oKulonSzg In ColBo.Values()
            If oIgKSzolgok.Eleme(oKulonSzg.sKSzolgId) Then
                hal.HozzaAdStr(oKulonSzg.sKSzolgId)
            End If
        Next

        wColBo = New colboKulonszolg
        For Each oKulonSzg In ColBo.Values()
            If Not hal.Eleme_e(oKulonSzg.sKSzolgId) Then
                wColBo.Add(oKulonSzg, oKulonSzg.sKSzolgId)
            End If
        Next

        ColBo = Nothing

        wColBoMindenkizar = New colboKulonszolg
        ' Example: with msRelacio "B", a service whose sErtRelacio is "K" is dropped, while one
        ' with "M" or "B" stays.
        If msRelacio <> "M" Then
            For Each oKulonSzg In wColBo.Values
                If oKulonSzg.sErtRelacio <> "M" And oKulonSzg.sErtRelacio <> msRelacio Then
                    wColBoMindenkizar.Add(oKulonSzg, oKulonSzg.sKSzolgId)
                End If
            Next

            For Each oKulonSzg In wColBoMindenkizar.Values
                wColBo.Remove(oKulonSzg.sKSzolgId)
            Next
            ' Services whose AlapErtKSz is a dropped one cannot stand alone, so TorolValKsz
            ' removes them and their own dependents too.
            For Each oKulonszg In wColBoMindenkizar.Values
                TorolValKsz(wColBo, oKulonszg.sKSzolgId)
            Next
            oKulonSzg = Nothing
        End If
        hal.ErtekStr = ""
        For Each oIgKulonSzolg In oIgKSzolgok.Values
            For Each oKulonSzg In wColBo.Values
                If oIgKulonSzolg.KulonSzolg.KizartKSzolgok.Eleme(oKulonSzg.sKSzolgId) Then
                    hal.HozzaAdStr(oKulonSzg.sKSzolgId)
                End If
                ' With bCsereKizaras, swap lists also exclude, but only swap lists of items that
                ' are not defaults (itAzonosito or itValtozat).
                If bCsereKizaras AndAlso Not oIgKulonSzolg.eIgTipus = clsIgKulonSzolg.EKSzIgTipus.itAzonosito And Not oIgKulonSzolg.eIgTipus = clsIgKulonSzolg.EKSzIgTipus.itValtozat Then
                    If oIgKulonSzolg.KulonSzolg.CsereKSzolgok.Eleme(oKulonSzg.sKSzolgId) Then
                        hal.HozzaAdStr(oKulonSzg.sKSzolgId)
                    End If
                End If
            Next
        Next

        For Each sKSzolgId In hal
            wColBo.Remove(sKSzolgId)
        Next
        hal.ErtekStr = ""
        For Each oKulonSzg In wColBo.Values
            If Not ValaszthatoKSzolg(oKulonSzg) Then
                hal.HozzaAdStr(oKulonSzg.sKSzolgId)
            End If
        Next
        For Each sKSzolgId In hal
            wColBo.Remove(sKSzolgId)
        Next
        ' The checks below run in a fixed order, and each runs only while sHiba is still empty, so
        ' the first reason found is reported.
        sHiba = ""
        ' A candidate that is already requested and passes the other filters leaves sHiba empty,
        ' since it only fails the "already requested" step.
        If Not oKulonszolg Is Nothing AndAlso Not wColBo.Eleme(oKulonszolg.sKSzolgId) Then
            If sHiba = "" Then
                If oKulonszolg.sErtRelacio <> "M" And oKulonszolg.sErtRelacio <> msRelacio Then
                    ' The relation picks between resource texts 28 and 29.
                    If msRelacio = "B" Then
                        sHiba = String.Format(clsResManager.GetString(28), SzolgValtozat.sNev, oKulonszolg.sNev)
                        '28=A(z) '{0}' szolgáltatási változat nem vehető igénybe belföldi feladáshoz a(z) "{1}" különszolgáltatás mellett!
                    Else
                        sHiba = String.Format(clsResManager.GetString(29), SzolgValtozat.sNev, oKulonszolg.sNev)
                        '"29=A(z) '{0}' szolgáltatási változat nem vehető igénybe külföldi feladáshoz a(z) """"{1}"""" különszolgáltatás mellett!"
                    End If
                End If
            End If
            If sHiba = "" Then
                For Each oIgKulonSzolg In oIgKSzolgok.Values
                    If oIgKulonSzolg.KulonSzolg.KizartKSzolgok.Eleme(oKulonszolg.sKSzolgId) Then
                        sHiba = String.Format(clsResManager.GetString(30), oIgKulonSzolg.KulonSzolg.sNev, oKulonszolg.sNev)
                        ' 30=A(z) '{0}' különszolgáltatás mellett nem vehető igénybe az(z) '{1}' különszolgáltatás!"
                        '"30=A(z) ""{0}"" különszolgáltatás mellett nem vehető igénybe az(z) """"{1}"""" különszolgáltatás!"
                        Exit For
                    ElseIf bCsereKizaras AndAlso oIgKulonSzolg.KulonSzolg.CsereKSzolgok.Eleme(oKulonszolg.sKSzolgId) Then
                        sHiba = String.Format(clsResManager.GetString(31), oIgKulonSzolg.KulonSzolg.sNev, oKulonszolg.sNev)
                        ' 31=A(z) '{0}' különszolgáltatás díjának megfizetése révén nem vehető igénybe az(z) '{1}' különszolgáltatás!"
                        '"31=A(z) ""{0}"" különszolgáltatás díjának megfizetése révén nem vehető igénybe az(z) """"{1}"""" különszolgáltatás!"
                        Exit For
                    End If
                Next
            End If
            If sHiba = "" Then
                ' Message 32 covers a candidate removed for another reason, such as
                ' ValaszthatoKSzolg rejecting it, that is not already requested.
                If Not oIgKSzolgok.Eleme(oKulonszolg.sKSzolgId) Then
                    sHiba = String.Format(clsResManager.GetString(32), oKulonszolg.sNev)
                    '32=Mivel a(z) '{0}' különszolgáltatás kizárt, ezért annak igénybevétele nem lehetséges!"
                    '"32=Mivel a(z) """"{0}"""" különszolgáltatás kizárt, ezért annak igénybevétele nem lehetséges!"
                End If
            End If
        End If

        ValaszthatoKSzolgok_func = wColBo
        wColBo = Nothing   '  törlöm a referencia-t !

        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".ValaszthatoKSzolgok_func } " & Err.Description)
    End Function
    Public Overridable Function UjKulonszolg(ByVal oKulonszolg As clsKulonszolg, Optional ByVal sParam As String = "") As String
        On Error GoTo hiba


        Dim sHiba As String = ""
        ' Only the error text is used; the returned list is discarded.
        ValaszthatoKSzolgok_func(mcolIgenybevettKSz, oKulonszolg, sHiba)
        If sHiba = "" Then
            ' Added as itValasztott, with Me as the owning service; UjKSzolg types its new
            ' defaults as itTrigger.
            sHiba = Me.UjKSzolg(oKulonszolg, Me, clsIgKulonSzolg.EKSzIgTipus.itValasztott)
            If sHiba = "" Then
                ' The item was just added under this id, so Item finds it and its Igenybevesz
                ' result becomes the outcome.
                sHiba = Item(oKulonszolg.sKSzolgId).Igenybevesz
            End If
            If sHiba = "" Then      ' sikeres volt a különszolgáltatás hozzáadása
                ' Arms Rollback only when validation, UjKSzolg and Igenybevesz all returned empty.
                mbRollBack = True
            End If
        End If

        UjKulonszolg = sHiba

        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".UjKulonszolg } " & Err.Description)

    End Function


    Sub Rollback()
        On Error GoTo hiba

        ' A second call, or a call with no successful UjKulonszolg before it, does nothing.
        If Not mbRollBack Then Exit Sub

        Dim oKulonSzolg As clsKulonszolg
        Dim oIgKulonSzolg As clsIgKulonSzolg
        ' Whether K_UVT or K_ENY was among the last added services is captured before anything is
        ' changed, for the SetErtek call below.
        Dim ErtNyil As Boolean = mcolPozTrigger.Eleme("K_UVT") Or mcolPozTrigger.Eleme("K_ENY")
        ' Unregisters every service the last UjKSzolg added, including its defaults.
        For Each oKulonSzolg In mcolPozTrigger.Values
            Feltetel.DelKulonszolg(oKulonSzolg.sKSzolgId)
        Next

        Dim Hal As clsHalmaz
        Dim KSzolgId As String

        Hal = New clsHalmaz
        Hal.Ismetleses = False
        ' Ids are collected and removed afterwards so the store is not changed while it is
        ' enumerated.
        For Each oIgKulonSzolg In mcolIgenybevettKSz.Values
            If mcolPozTrigger.Eleme(oIgKulonSzolg.KulonSzolg.sKSzolgId) Then
                Hal.HozzaAdStr(oIgKulonSzolg.KulonSzolg.sKSzolgId)
            End If
        Next
        For Each KSzolgId In Hal
            Me.mcolIgenybevettKSz.Remove(KSzolgId)
        Next
        Hal = Nothing

        If ErtNyil Then Feltetel.SetErtek(-1)     '   Mindenképpen vissza kell tenni a függő dolgokat jelölő feltételek  -1-et, 
        '   Mert másossal felülírásankor nincs K_ENY akkor sem !

        For Each oIgKulonSzolg In mcolNegTrigger.Values
            ' Items that the last UjKSzolg replaced are registered with Feltetel again and
            ' returned to the store.
            Feltetel.AddKulonszolg(oIgKulonSzolg)
            mcolIgenybevettKSz.Add(oIgKulonSzolg, oIgKulonSzolg.KulonSzolg.sKSzolgId)
        Next

        mbRollBack = False
        Exit Sub
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Rollback } " & Err.Description)
    End Sub

    Overridable Function KulonszolgTorol(ByVal oKulonszolg As clsKulonszolg, Optional ByVal sParam As String = "") As String

        Dim oIgKSz As clsIgKulonSzolg = Nothing
        Dim oCsereCSg As clsIgKulonSzolg = Nothing
        Dim oAlapCsg As clsIgKulonSzolg = Nothing
        On Error GoTo hiba


        KulonszolgTorol = ""
        Dim lTorolheto As Boolean = True
        oIgKSz = mcolIgenybevettKSz(oKulonszolg.sKSzolgId)
        ' Defaults (itAzonosito or itValtozat) can never be deleted here; they get message 34.
        If Not oIgKSz.eIgTipus = clsIgKulonSzolg.EKSzIgTipus.itAzonosito And Not oIgKSz.eIgTipus = clsIgKulonSzolg.EKSzIgTipus.itValtozat Then
            ' Deletion is refused when any requested item's AlapErtKSz is this service or lists it
            ' among its CsereKSzolgok. The first such item is named in message 33.
            For Each ocik As clsIgKulonSzolg In mcolIgenybevettKSz.Values
                If Not ocik.KulonSzolg.AlapErtKSz Is Nothing Then
                    If ocik.KulonSzolg.AlapErtKSz.sKSzolgId = oIgKSz.KulonSzolg.sKSzolgId OrElse ocik.KulonSzolg.AlapErtKSz.CsereKSzolgok.Eleme(oIgKSz.KulonSzolg.sKSzolgId) Then
                        lTorolheto = False
                        oAlapCsg = ocik
                        Exit For
                    End If
                End If
            Next

            ' bEllenorzesNelkul bypasses the dependency check; defaults stay protected regardless.
            If lTorolheto Or Me.bEllenorzesNelkul Then
                mcolIgenybevettKSz.Remove(oKulonszolg.sKSzolgId)
                Feltetel.DelKulonszolg(oKulonszolg.sKSzolgId)
            Else
                KulonszolgTorol = String.Format(clsResManager.GetString(33), oAlapCsg.KulonSzolg.sNev, oKulonszolg.sNev)
                '33=A(z) '{0}' alapértelmezett különszolgáltatás kizárt, ezért annak törlése nem lehetséges!
                '"33=A(z) ""{0}"" alapértelmezett különszolgáltatás kizárt, ezért annak törlése nem lehetséges!"

            End If
        Else
            KulonszolgTorol = String.Format(clsResManager.GetString(34), oKulonszolg.sNev)
            '"34=Az(a) '{0}' különszolgáltatás nem törölhető, mivel kizárólag a szolgáltatás megfizetéséhez szükséges!"
            '"34=Az(a) """"{0}"""" különszolgáltatás nem törölhető, mivel kizárólag a szolgáltatás megfizetéséhez szükséges!"
        End If


        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".KulonszolgTorol } " & Err.Description)
    End Function

    Overridable Function KulondijSzamitas() As Boolean
        Dim oIgKulonSzolg As clsIgKulonSzolg
        Dim oIgKulonSzolgK As clsIgKulonSzolg = Nothing
        Dim KSzolgId As String
        On Error GoTo hiba
        ' The result is the And of every DijSzamitas return, starting from True, and mdKulonDij is
        ' rebuilt from zero.
        KulondijSzamitas = True
        mdKulonDij = 0
        Dim lSzamitandoAD As Boolean
        Dim lSzamitandoKD As Boolean

        For Each oIgKulonSzolg In mcolIgenybevettKSz.Values
            ' Items whose owning service's base is "A_111_LEV" are set to a zero fee and skipped
            ' entirely.
            If oIgKulonSzolg.IgSzolg.AlapSzolg.sSzolgId = "A_111_LEV" Then
                oIgKulonSzolg.Dij = 0
                Continue For
            End If
            ' lSzamitandoAD decides whether DijSzamitas runs (otherwise Dij is zeroed).
            ' lSzamitandoKD decides whether the resulting Dij is added to mdKulonDij.
            lSzamitandoAD = True
            lSzamitandoKD = True
            With oIgKulonSzolg
                KSzolgId = .KulonSzolg.sKSzolgId
                Select Case KSzolgId
                    Case "K_BER"
                        lSzamitandoAD = False
                        ' K_BER is kept aside here and calculated only after every other item,
                        ' below.
                        oIgKulonSzolgK = oIgKulonSzolg
                    Case "K_TOR"
                        ' Example: with relation "K" and both K_TOR and K_TER requested, the K_TOR
                        ' fee is calculated but left out of mdKulonDij. Under other relations, for
                        ' the listed base services, its calculation is skipped and Dij is set to
                        ' zero instead.
                        Select Case Me.Relacio
                            Case "K"
                                lSzamitandoKD = Not mcolIgenybevettKSz.Eleme("K_TER")
                            Case Else
                                Select Case Me.AlapSzolg.sSzolgId
                                    Case "A_173_EKP", "A_171_BPP", "A_172_BPE"
                                        lSzamitandoAD = Not mcolIgenybevettKSz.Eleme("K_TER")
                                    Case "A_175_UZL"
                                        lSzamitandoAD = Not mcolIgenybevettKSz.Eleme("K_EXT")
                                End Select
                        End Select
                    Case "K_EXP"
                        ' K_EXP and K_MEH are calculated but not summed when K_ROM is also
                        ' requested.
                        lSzamitandoKD = Not mcolIgenybevettKSz.Eleme("K_ROM")
                    Case "K_MEH"
                        lSzamitandoKD = Not mcolIgenybevettKSz.Eleme("K_ROM")
                End Select

                If lSzamitandoAD Then
                    KulondijSzamitas = KulondijSzamitas And .DijSzamitas
                    If lSzamitandoKD Then
                        mdKulonDij += .Dij
                    End If
                Else
                    .Dij = 0
                End If
            End With
        Next

        ' The deferred K_BER item is calculated last and always added to the sum.
        If Not oIgKulonSzolgK Is Nothing Then
            With oIgKulonSzolgK
                KulondijSzamitas = KulondijSzamitas And .DijSzamitas
                mdKulonDij += .Dij
            End With
        End If

        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".KulondijSzamitas } " & Err.Description)
    End Function

    Overrides Function DijTenyezo(Optional ByVal eTenyezo As clsIgenybevettSzolg.EDijTenyezo = clsIgenybevettSzolg.EDijTenyezo.dtViszonylat) As String
        On Error GoTo hiba

        Select Case eTenyezo
            Case clsIgenybevettSzolg.EDijTenyezo.dtRelacio
                ' Only the relation factor is answered here, from msRelacio; every other factor
                ' comes from the base class.
                Return msRelacio
            Case Else
                Return MyBase.DijTenyezo(eTenyezo)
        End Select

        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, "DijTenyezo } " & Err.Description)
    End Function


    'Property kiemelése a DijfizSzamitas-tól és újramegírása

    Overrides Function FizdijSzamitas(Optional ByVal vbPortohoz As Boolean = False) As String
        Dim oIgKulonSzolg As clsIgKulonSzolg
        Dim oIgKulonSzolg_K As clsKSzGeneral = Nothing

        ' Payable values start equal to the calculated ones. The rules below only zero some of
        ' them, except for the K_BER recalculation in porto mode.
        mdFizKulonDij = 0

        On Error GoTo hiba

        Me.FizAlapdij = Me.Alapdij

        For Each oIgKulonSzolg In mcolIgenybevettKSz.Values
            With oIgKulonSzolg
                .FizDij = .Dij   '--> A fiz. díjak kezdetben megegyeznek az eredeti, számított díjakkal

            End With
        Next                          '   Kezdeti értékek beállítása vége

        ' With K_PSZ or K_INV requested, the base fee and every item are payable at zero, and the
        ' method stops after totalling.
        If mcolIgenybevettKSz.Eleme("K_PSZ") Or mcolIgenybevettKSz.Eleme("K_INV") Then
            Me.FizAlapdij = 0
            For Each oIgKulonSzolg In mcolIgenybevettKSz.Values
                oIgKulonSzolg.FizDij = 0
            Next
            FizSzummaDij()
            Return ""                       '   Ingyenes
        End If

        ' Relation "K" with both K_TOR and K_TER: K_TER becomes payable at zero.
        If msRelacio = "K" AndAlso mcolIgenybevettKSz.Eleme("K_TOR") And mcolIgenybevettKSz.Eleme("K_TER") Then
            oIgKulonSzolg = mcolIgenybevettKSz.Item("K_TER")          '   Törés is szerepel, akkor a visszener törésű tértivet nem számítja fel.
            oIgKulonSzolg.FizDij = 0
            oIgKulonSzolg = Nothing
        End If
        Dim KizartKSzolgok As clsHalmaz
        Dim kSzolgId As String
        ' Without vbPortohoz, K_BER zeroes the base fee and every item except those in the
        ' parameter set read for K_BER and the base service.
        If Not vbPortohoz Then
            If mcolIgenybevettKSz.Eleme("K_BER") Then    '   Belorvosi bizonyítványt is tartalmaz
                KizartKSzolgok = New clsHalmaz(clsUtilities.GetSzolgParamLikeSzolgCsop("K_BER", Me.AlapSzolg.sSzolgId, "nem_nullazandoksz"))
                Me.FizAlapdij = 0
                For Each oIgKulonSzolg In mcolIgenybevettKSz.Values
                    If Not KizartKSzolgok.Eleme_e(oIgKulonSzolg.KulonSzolg.sKSzolgId) Then
                        oIgKulonSzolg.FizDij = 0
                    End If
                Next
            End If
        Else
            ' With vbPortohoz, only the items in the parameter set and K_BER itself are zeroed.
            ' K_BER's fee is then recalculated and made payable again, and the base fee stays.
            If mcolIgenybevettKSz.Eleme("K_BER") Then    '   Belorvosi bizonyítványt is tartalmaz 
                Dim lIgK As clsIgKulonSzolg
                KizartKSzolgok = New clsHalmaz(clsUtilities.GetSzolgParamLikeSzolgCsop("K_BER", Me.AlapSzolg.sSzolgId, "nem_nullazandoksz"))
                For Each lIgK In mcolIgenybevettKSz.Values
                    If KizartKSzolgok.Eleme_e(lIgK.KulonSzolg.sKSzolgId) Or lIgK.KulonSzolg.sKSzolgId = "K_BER" Then
                        lIgK.FizDij = 0
                        If lIgK.KulonSzolg.sKSzolgId = "K_BER" Then oIgKulonSzolg_K = lIgK
                    End If
                Next
                FizSzummaDij()
                ' The K_BER item is assigned to a clsKSzGeneral variable; NewKSz creates K_BER as
                ' clsKSzGeneral, since it has no case of its own.
                oIgKulonSzolg_K.DijSzamitas()        '   A  belorvosi szerepel a FizDij is kiírva sose !
                oIgKulonSzolg_K.FizDij = oIgKulonSzolg_K.Dij '   A  belorvosi szerepel a FizDij is kiírva sose !
                FizSzummaDij()
            End If
        End If


        ' The total is refreshed once more on every path that reaches here, and the result is
        ' always empty.
        FizSzummaDij()
        Return ""

        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".FizdijSzamitas_func } " & Err.Description)
    End Function

    Friend Sub FizSzummaDij()
        On Error GoTo hiba

        Dim oKulonSzolg As clsIgKulonSzolg

        ' The sum is rebuilt from zero each call. For example, FizAlapdij 200 with items at 30 and
        ' 0 gives mdFizKulonDij 30 and FizDij 230.
        mdFizKulonDij = 0

        For Each oKulonSzolg In mcolIgenybevettKSz.Values
            mdFizKulonDij += oKulonSzolg.FizDij
        Next

        MyBase.FizDij = MyBase.FizAlapdij + mdFizKulonDij


        Exit Sub
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijFizetendo } " & Err.Description)
    End Sub
    '<--


    Friend Sub Init(ByVal sSzolgId As String, ByVal oKSZIgSzolg As clsKSZIgSzolg)
        Dim sHiba As String = ""
        On Error GoTo hiba

        ' An id is either a base service, initialised directly, or a service variant. For a
        ' variant, SzolgValtozat is set and the base is initialised with the variant's AlapSzolg.
        If gIsAlapszolg(sSzolgId) Then
            MyBase.Init(sSzolgId, Nothing, True)
        ElseIf gIsSzolgValtozat(sSzolgId) Then
            SzolgValtozat = gcolSzolgValtozatok(sSzolgId)
            MyBase.Init("", SzolgValtozat.AlapSzolg, True)
            If Not SzolgValtozat.AlapErtKSz Is Nothing Then
                ' The variant's own default service is added as itValtozat, owned by oKSZIgSzolg.
                sHiba = UjKSzolg(SzolgValtozat.AlapErtKSz, oKSZIgSzolg, clsIgKulonSzolg.EKSzIgTipus.itValtozat)
            End If
            If sHiba <> "" Then
                Throw New Exception("Hiba1")
            End If
        Else
            Throw New Exception("Hiba2") ' Sose történhet meg ...
        End If

        ' A base service without a colAlapKszolgok collection has no default services to add.
        If MyBase.AlapSzolg.colAlapKszolgok Is Nothing Then Exit Sub
        ' ebenne van alap különszolgáltatás
        Dim oKSzolg As clsKulonszolg
        ' Each default of the base service is added as itAzonosito. Any refusal is turned into an
        ' exception, which the handler re-raises with the type and member prefix.
        For Each oKSzolg In MyBase.AlapSzolg.colAlapKszolgok.Values
            sHiba = UjKSzolg(oKSzolg, oKSZIgSzolg, clsIgKulonSzolg.EKSzIgTipus.itAzonosito)
            If sHiba <> "" Then
                Throw New Exception(sHiba)
            End If
        Next

        Exit Sub
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Init } " & Err.Description)
    End Sub


    Friend Function UjKSzolg(ByVal oKulonszolg As clsKulonszolg, ByVal oKSZIgSzolg As clsKSZIgSzolg, ByVal sIgKSzTipus As clsIgKulonSzolg.EKSzIgTipus) As String
        On Error GoTo hiba
        Dim sHiba As String = ""
        Dim oIgKSzolg As clsIgKulonSzolg
        Dim oIgKulonSzolgK As clsIgKulonSzolg
        Dim oIgKSzBo As colboIgKulonszolg
        Dim oFelt As clsFeltetel
        Dim oAlapertékKSz As clsKulonszolg
        Dim colboAlapertekKSz As colboKulonszolg
        Dim sIgKSzTipFinal As clsIgKulonSzolg.EKSzIgTipus
        Dim sIgKSzTip As clsIgKulonSzolg.EKSzIgTipus

        ' oIgKSzBo collects only the items this call creates. Registration, type assignment and
        ' trigger bookkeeping all work on that list.
        oIgKSzBo = New colboIgKulonszolg
        colboAlapertekKSz = oKulonszolg.OsszesAlapErtKSz

        ' Feltetel must already exist; without it the call raises the text of resource 37.
        If Feltetel Is Nothing Then     '   Csak akkor megfelelő, amikor a vizsgált most hozzá van adva, 
            '   Tehát nem az előző az első alkalommal, konstruktorban ...
            Throw New Exception(clsResManager.GetString(37))
        Else
            oFelt = Feltetel

            '   Hozzáadja a megadottat, ha nincs hozzáadva
            
            If Not mcolIgenybevettKSz.Eleme(oKulonszolg.sKSzolgId) Then
                oIgKSzolg = NewKSz(oKulonszolg.sKSzolgId)
                oIgKSzolg.KulonSzolg = oKulonszolg
                ' If Feltetel refuses the service, it is deleted from Feltetel again and message
                ' 35 is returned before anything reaches the store.
                If Not oFelt.AddKulonszolg(oIgKSzolg) Then
                    oFelt.DelKulonszolg(oIgKSzolg.KulonSzolg.sKSzolgId)
                    sHiba = String.Format(clsResManager.GetString(35), oIgKSzolg.KulonSzolg.sNev)
                    ' 35=Az '{0}' különszolgáltatást az "A" viszonylatban nem lehet hozzáadni !"
                    Return sHiba   '   Nem tudta hozzáadni a különszolgáltatást (talán tiltás miatt).
                End If
                oIgKSzBo.Add(oIgKSzolg, oIgKSzolg.KulonSzolg.sKSzolgId)

                oIgKSzolg = Nothing
            End If

            '   Hozzáadja a megadottnak az alapértékit is, ha nincs hozzáadva

            If Not colboAlapertekKSz Is Nothing Then

                For Each oAlapertékKSz In colboAlapertekKSz.Values
                    ' A default is skipped when it is already requested or when any of its
                    ' CsereKSzolgok is, because a swap counts as already providing it.
                    If Not mcolIgenybevettKSz.Eleme(oAlapertékKSz.sKSzolgId) AndAlso
                        Not mcolIgenybevettKSz.ElemeBarmely(oAlapertékKSz.CsereKSzolgok) Then
                        oIgKSzolg = NewKSz(oAlapertékKSz.sKSzolgId)
                        oIgKSzolg.KulonSzolg = oAlapertékKSz
                        If oFelt.AddKulonszolg(oIgKSzolg) Then 'Itt nincs probléma, mert a hozzáadott különszolgáltatás alapértelmezett
                            oIgKSzBo.Add(oIgKSzolg, oIgKSzolg.KulonSzolg.sKSzolgId)
                        Else
                            Dim oIgKSzCur As clsIgKulonSzolg
                            ' On a refused default, every item this call has registered so far,
                            ' including the requested service itself, is unregistered. Message 36
                            ' is returned and the store is left unchanged.
                            For Each oIgKSzCur In oIgKSzBo.Values
                                oFelt.DelKulonszolg(oIgKSzCur.KulonSzolg.sKSzolgId)
                            Next
                            sHiba = String.Format(clsResManager.GetString(36), oIgKSzolg.KulonSzolg.sNev)
                            '36="Az(a) '{0}' különszolgáltatást az 'A' viszonylatban nem lehető hozzáadni !"
                            Return sHiba
                        End If

                        oIgKSzolg = Nothing
                    End If
                Next

            End If

            ' Defaults pulled in by a chosen service are typed itTrigger; for other types they
            ' share the requested service's type.
            If sIgKSzTipus = clsIgKulonSzolg.EKSzIgTipus.itValasztott Then
                sIgKSzTip = clsIgKulonSzolg.EKSzIgTipus.itTrigger
            Else
                sIgKSzTip = sIgKSzTipus
            End If

            ' For a service with IsModulKulonszolg, mcolPozTrigger is neither cleared nor
            ' extended, so it keeps the previous call's list. mcolNegTrigger is always cleared.
            If Not oKulonszolg.IsModulKulonszolg Then
                mcolPozTrigger.RemoveAll()
            End If
            mcolNegTrigger.RemoveAll()

            For Each oIgKSzolg In oIgKSzBo.Values
                If oIgKSzolg.KulonSzolg.sKSzolgId = oKulonszolg.sKSzolgId Then
                    sIgKSzTipFinal = sIgKSzTipus
                Else
                    sIgKSzTipFinal = sIgKSzTip
                End If


                '   Hozzáadottal kizáró különszolgáltatások, 
                For Each oIgKulonSzolgK In mcolIgenybevettKSz.Values
                    If oIgKSzolg.KulonSzolg.CsereKSzolgok.Eleme(oIgKulonSzolgK.KulonSzolg.sKSzolgId) Then
                        mcolNegTrigger.Add(oIgKulonSzolgK, oIgKulonSzolgK.KulonSzolg.sKSzolgId)
                        If sIgKSzTipus = clsIgKulonSzolg.EKSzIgTipus.itValasztott _
                        AndAlso Not sIgKSzTipFinal = clsIgKulonSzolg.EKSzIgTipus.itAzonosito AndAlso Not sIgKSzTipFinal = clsIgKulonSzolg.EKSzIgTipus.itValtozat Then
                            sIgKSzTipFinal = oIgKulonSzolgK.eIgTipus       ' Azonosítóból vagy választottól is választott, ha azt kizárja.
                        End If
                    End If
                Next
                oIgKSzolg.eIgTipus = sIgKSzTipFinal
                oIgKSzolg.IgSzolg = oKSZIgSzolg
                ' Items are added one by one, so an item added earlier in this loop is also
                ' checked against the swap lists of later new items.
                mcolIgenybevettKSz.Add(oIgKSzolg, oIgKSzolg.KulonSzolg.sKSzolgId)
                If Not oKulonszolg.IsModulKulonszolg Then mcolPozTrigger.Add(oIgKSzolg.KulonSzolg, oIgKSzolg.KulonSzolg.sKSzolgId)       'Be kell hozni, mechanizmus tevékenységének alapja !
            Next

            ' Replaced items leave the store only after every new item is in place; they stay in
            ' mcolNegTrigger for Rollback.
            For Each oIgKSzolg In mcolNegTrigger.Values()
                mcolIgenybevettKSz.Remove(oIgKSzolg.KulonSzolg.sKSzolgId)
            Next
        End If

        oIgKSzBo = Nothing          '   törlöm a referencia-t !

        ' Returns empty both on success and when the service was already requested and no default
        ' was missing.
        Return sHiba
hiba:
        oIgKSzBo = Nothing          '   törlöm a referencia-t !
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".UjKSzolg } " & Err.Description)
    End Function
    Function IgenybevettSzolg() As clsIgenybevettSzolg
        Return Me
    End Function
    Private Function NewKSz(ByVal sKSzolgId As String) As clsIgKulonSzolg
        On Error GoTo hiba

        ' K_EFF and K_EFC share one class, and every id not listed here gets clsKSzGeneral.
        Select Case sKSzolgId
            Case "K_UVT"
                Return New clsKSzUVT
            Case "K_FNK"
                Return New clsKSzFNK
            Case "K_ENY"
                Return New clsKSzENY
            Case "K_EFF", "K_EFC"
                Return New clsKSzEFFC
            Case "K_TEP"
                Return New clsKSzTEP
            Case "K_IDA"
                Return New clsKSzIda
            Case "K_HUL"
                Return New clsKSzHUL
            Case "K_POT"
                Return New clsKSzPOT
            Case "K_CSE"
                Return New clsKszCserecsomag
            Case "K_CSA"
                Return New clsKszAlapcsomag
            Case Else
                Return New clsKSzGeneral
        End Select


        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".NewKSz } " & Err.Description)
    End Function

    Function SetRelacio(ByRef sRelacio As String) As String
        On Error GoTo hiba

        SetRelacio = ""

        ' msRelacio changes only when Feltetel accepts the new relation; otherwise it keeps its
        ' value and the text of resource 38 is returned.
        If Feltetel.SetRelacio(sRelacio) Then
            msRelacio = sRelacio
        Else
            Return clsResManager.GetString(38)
            '38="Nem lehetséges a megadott relációs tényező beállítása !"
        End If

        Exit Function
hiba:
        Err.Raise(Err.Number, , TypeName(Me) & ".SetRelacio } " & Err.Description)

    End Function

    Overridable Function ErtNyilvSzukseges() As Boolean
        ' Only defaults (itAzonosito or itValtozat) are checked; a chosen or triggered K_ENY does
        ' not count.
        Return Me.AlapertKSzolgok.Eleme("K_ENY")
    End Function
    Overridable Function UVSzukseges() As Boolean
        ' Only defaults (itAzonosito or itValtozat) are checked; a chosen or triggered K_UVT does
        ' not count.
        Return Me.AlapertKSzolgok.Eleme("K_UVT")
    End Function
End Class
End Namespace
