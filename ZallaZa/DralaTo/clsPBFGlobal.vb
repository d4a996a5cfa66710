' Holds the shared postal service catalogue and tariff tables, and computes fees from them.
' Initialize copies an init data object into shared collections: basic services, special services
' keyed "id#group", service variants, products, fee rows, lookup lists and a condition tree. It
' must run before any lookup or fee method, and CleanUp empties the catalogue and clears the flag
' so that the next Initialize rebuilds it. Each fee method first picks one matching row through a
' private search, where an empty criterion on either side matches anything, then applies the row's
' tier or formula and converts the result to net for a foreign taxpayer. Other helpers validate
' phone numbers and e-mail addresses, compute check digits and build choice lists.
Imports ClsStr1
Imports ClsStr1.POB
Imports ClsStr1.POB.clsPOBGlobal
Imports ClsStr1.POB.clsPOBCoder
Imports Cimiratkitolto.Model
Imports ZallaZa.CommonLib

Namespace DralaTo
    ''' <summary>
    ''' Every member is Shared, so the catalogue is process-wide: all callers see the same
    ''' collections, and a forced Initialize or a CleanUp changes them for everyone at once.
    ''' </summary>
    Public Class clsPBFGlobal
        ''' <summary>
        ''' Lazy caches filled by getKedvezmenyesKulonSzolgaltatasok and
        ''' getKedvezmenyesSzolgaltatasokKSZHez; CleanUp sets them back to Nothing so the next call
        ''' rebuilds them.
        ''' </summary>
        Private Shared oKedvezmenyesKulonSzolgaltatasok As clsHalmaz
        Private Shared oKedvezmenyesSzolgaltatasokEFF As clsHalmaz

        ''' <summary>
        ''' Basic services keyed by their sSzolgId; only ids passing gIsAlapszolg, that is starting
        ''' with "A_", are loaded.
        ''' </summary>
        Public Shared gcolAlapSzolgok As colboAlapszolg
        ''' <summary>
        ''' Special services keyed "sKSzolgId#sSzolgCsopKod", so one id can appear once per service
        ''' group, e.g. K_IDA#A_175 and K_IDA#A_176 side by side.
        ''' </summary>
        Public Shared gcolKulonszolgok As colboKulonszolg
        ''' <summary>
        ''' The same special services bucketed by id alone, letting GetKulonSzolg scan only the
        ''' group entries of one id instead of the whole gcolKulonszolgok.
        ''' </summary>
        Private Shared ghashKulonszolgok As Dictionary(Of String, colboKulonszolg)
        ''' <summary>
        ''' Service variants keyed by sValtozatId, each linked to its basic service, its default
        ''' special service and its selectable special services.
        ''' </summary>
        Public Shared gcolSzolgValtozatok As colboSzolgValtozat
        Public Shared gcolPostaiTermekek As colboPostaiTermek
        ''' <summary>
        ''' Condition tree built at the end of Initialize; each stored condition sits under a
        ''' 13-item path made of group, service, relation, country and nine condition attributes.
        ''' </summary>
        Public Shared gsoSzolgFeltetelFa As clsTree

        ''' <summary>
        ''' Condition attribute objects keyed
        ''' "#code#lowerValue#upperValue#lowerWeight#upperWeight#payment", so an identical attribute
        ''' set is created once and shared by several conditions.
        ''' </summary>
        Private Shared gsocolFeltData As colboFeltData
        ''' <summary>
        ''' Conditions keyed by a running counter "1", "2", … in load order.
        ''' </summary>
        Private Shared gsocolSzolgFeltetel As colboSzolgFeltetel
        ''' <summary>
        ''' Basic-service fee rows keyed "#" plus GetKey; ASzDijLekerdezes scans all of them on each
        ''' request.
        ''' </summary>
        Private Shared gsocolAlapSzolgDij As POB.colBase
        Private Shared gsocolKulonszolgDij As POB.colBase
        ''' <summary>
        ''' Special-service fee rows bucketed by sSzolg, so KSzDijLekerdezes only walks the rows of
        ''' the requested id; the same rows are also stored flat in gsocolKulonszolgDij.
        ''' </summary>
        Private Shared ghashKulonszolgDij As Dictionary(Of String, POB.colBase)
        ''' <summary>
        ''' Stepped fee rows, scanned in full by LepcsosDijLekerdezes, which requires exactly one
        ''' match.
        ''' </summary>
        Private Shared gsocolLepcsoDij As POB.colBase
        ''' <summary>
        ''' Multiplier fee rows, scanned by SzorzosDijLekerdezes, which also requires exactly one
        ''' match.
        ''' </summary>
        Private Shared gsocolSzorzosDij As POB.colBase
        Public Shared gsocolAFAKulcsok As POB.colBase
        ''' <summary>
        ''' When True, every fee method converts its gross result to a net value through
        ''' CalculateNetValue with the applicable VAT key.
        ''' </summary>
        Public Shared IsKulfoldiAdoalany As Boolean
        ''' <summary>
        ''' Copied from the init data on each Initialize run and exposed read-only through
        ''' sPHDijTipus.
        ''' </summary>
        Private Shared msPHDijTipus As String

        'Ezt ugyan csak a bejövőben használjuk jelenleg, de itt útja van 
        Private Shared mListOfKszDijNelkul As List(Of String)
        ''' <summary>
        ''' Set at the end of an Initialize run that raised no exception and cleared by CleanUp;
        ''' while True, Initialize without bForce does nothing.
        ''' </summary>
        Private Shared mbInitialized As Boolean = False
        ''' <summary>
        ''' Size categories consulted by GetMeret in list order; the list passed to Initialize is
        ''' stored as given.
        ''' </summary>
        Private Shared moMeretek As List(Of MeretBeallitas)
        'Ez a kezbhely,extra by szolgcsoport
        'Az extralekéres csak kézbesítési módoktól függ, ez a befuziszolg2
        'Ez minden import fajtánál feltöltendő
        Private Shared gsocolKszolgXKezbHelyExtraMegkotes As Dictionary(Of String, HashSet(Of clsKezbHelyExtra))

        ''' <summary>
        ''' Fee type from the init data of the last Initialize; Nothing before the first run.
        ''' </summary>
        Public Shared ReadOnly Property sPHDijTipus As String

            Get
                Return msPHDijTipus
            End Get
        End Property
        ''' <summary>
        ''' Returns the Kategoria of the first size setting that can hold the parcel. The three
        ''' dimensions are sorted ascending and compared with X, Y and Z, so each setting must list
        ''' its sides smallest first. E.g. 30×10×20 becomes 10,20,30 and fits an entry with X≥10,
        ''' Y≥20 and Z≥30. Because the first fit wins, the order of moMeretek decides between
        ''' entries that both fit. All three zero means no size and yields an empty string; a parcel
        ''' too big for every entry raises.
        ''' </summary>
        Public Shared Function GetMeret(ByVal x As Long, ByVal y As Long, ByVal z As Long) As String
            If ((x = 0) And (y = 0) And (z = 0)) Then
                Return ""
            End If

            ' The Long inputs are narrowed into Integer slots, so each dimension must fit the
            ' Integer range or the conversion overflows.
            Dim oArray() As Integer = {x, y, z}
            Array.Sort(oArray)
            For Each oMeretBeallitas In moMeretek
                If (oMeretBeallitas.X >= oArray(0)) AndAlso (oMeretBeallitas.Y >= oArray(1)) AndAlso (oMeretBeallitas.Z >= oArray(2)) Then
                    Return oMeretBeallitas.Kategoria
                End If
            Next
            Throw New ApplicationException("Méret túl nagy")
        End Function

        ''' <summary>
        ''' Finds the allowed delivery-place/extra set for a special service by trying its group
        ''' code and then ever shorter prefixes of it. For "A_175" the keys tried are K#A_175,
        ''' K#A_17 and K#A_1, and the first existing key wins. An empty group code or one of up to
        ''' three characters is tried once as it stands. Returns Nothing when no key exists.
        ''' </summary>
        Private Shared Function FindErtelmezettKezbhelyek(xsKszolgKod As String, xsSzolgCsopKod As String) As HashSet(Of clsKezbHelyExtra)
            Dim rOdathWithExakylySame As HashSet(Of clsKezbHelyExtra) = Nothing
            Dim sSzolgCsopKod As String = xsSzolgCsopKod
            Dim liKod As Integer = 0
            If Not String.IsNullOrEmpty(sSzolgCsopKod) Then
                liKod = sSzolgCsopKod.Length
            End If


            Do
                If gsocolKszolgXKezbHelyExtraMegkotes.TryGetValue(xsKszolgKod & "#" & sSzolgCsopKod, rOdathWithExakylySame) Then
                    Return rOdathWithExakylySame
                End If
                ' Three characters is the floor, so a group like "A_1" is still tried but "A_"
                ' never is.
                If (liKod <= 3) Then
                    Exit Do
                End If
                liKod -= 1
                sSzolgCsopKod = xsSzolgCsopKod.Substring(0, liKod)
            Loop
            Return Nothing
        End Function
        ''' <summary>
        ''' Tells whether a delivery-place/extra pair is permitted for a special service in a group.
        ''' With no registered set the answer is True. Otherwise the pair passes when the set holds
        ''' it exactly, holds the same delivery place with an empty extra, or holds the same extra
        ''' with an empty delivery place. E.g. a set {("PP",""), ("","1")} accepts ("PP","0") and
        ''' ("HA","1") but rejects ("HA","0"). The Contains checks on new instances only hit if
        ''' clsKezbHelyExtra compares by its two fields.
        ''' </summary>
        Public Shared Function IsKszolgErtelmezettKezbHelyExtraEseten(sKszolgKod As String, sSzolgCsopKod As String, oKezbHelyExtra As clsKezbHelyExtra) As Boolean
            Dim rOdathWithExakylySame As HashSet(Of clsKezbHelyExtra) = FindErtelmezettKezbhelyek(sKszolgKod, sSzolgCsopKod)
            If (rOdathWithExakylySame IsNot Nothing AndAlso Not rOdathWithExakylySame.Contains(oKezbHelyExtra)) Then
                If (Not rOdathWithExakylySame.Contains(New clsKezbHelyExtra() With {.sExtra = "", .sKezbHely = oKezbHelyExtra.sKezbHely})) Then
                    If (Not rOdathWithExakylySame.Contains(New clsKezbHelyExtra() With {.sExtra = oKezbHelyExtra.sExtra, .sKezbHely = ""})) Then
                        Return False
                    End If
                End If
            End If
            Return True
        End Function
        ''' <summary>
        ''' Registers one allowed pair under the exact key "kszolg#group"; no prefix shortening
        ''' happens here, that is left to the lookup. A pair with both parts empty adds nothing, so
        ''' conditions without delivery mode or extra never create a restriction. The set for a key
        ''' is created on first use.
        ''' </summary>
        Public Shared Sub AddKszolgErtelmezettKezbHelyExtraEseten(sKszolgKod As String, sSzolgCsopKod As String, sKezbHely As String, sExtra As String)
            Dim rOdathWithExakylySame As HashSet(Of clsKezbHelyExtra) = Nothing
            If (Not String.IsNullOrEmpty(sKezbHely) OrElse Not String.IsNullOrEmpty(sExtra)) Then
                Dim oKezbHelyExtra As New clsKezbHelyExtra() With {.sExtra = sExtra, .sKezbHely = sKezbHely}
                If Not gsocolKszolgXKezbHelyExtraMegkotes.TryGetValue(sKszolgKod & "#" & sSzolgCsopKod, rOdathWithExakylySame) Then
                    rOdathWithExakylySame = New HashSet(Of clsKezbHelyExtra)()
                    gsocolKszolgXKezbHelyExtraMegkotes.Add(sKszolgKod & "#" & sSzolgCsopKod, rOdathWithExakylySame)
                End If
                rOdathWithExakylySame.Add(oKezbHelyExtra)
            End If
        End Sub
        ''' <summary>
        ''' Builds the whole catalogue from oInitData and returns the collected error text, where an
        ''' empty string means no problem was found. Data problems are appended line by line and
        ''' loading carries on, so a non-empty result can still come with a usable catalogue and
        ''' mbInitialized set. An exception aborts the rest and replaces all text with its message.
        ''' The order matters: basic services first, then special services in two passes, variants,
        ''' fee rows and finally the condition tree, since each later step looks up items built
        ''' earlier.
        ''' </summary>
        Public Shared Function Initialize(ByVal bForce As Boolean, ByVal oInitData As ClsStr1.POB.clsInitData, ByVal oMeretek As List(Of MeretBeallitas)) As String

            Dim ssError As String = ""
            Dim ssUzKezSzolg As String = ""

            Try
                ' Runs only on the first call or when forced; a repeat call without bForce returns
                ' an empty string and keeps the existing data.
                If (Not mbInitialized) Or bForce Then
                    IsKulfoldiAdoalany = oInitData.IsKulfoldiAdoalany
                    moMeretek = oMeretek
                    msPHDijTipus = oInitData.sPHDijTipus
                    Dim oSzoSzolgaltatas As New sclsSzolgaltatas
                    Dim oSzoKulonSzolg As New sclsKulonSzolg
                    Dim oSzoSzolgValtozat As New sclsSzolgValtozat
                    Dim oSzoPostaiTermek As New sclsPostaiTermek
                    Dim oSzoszolgParam As New sclsSzolgParam
                    Dim oASzDij As New sclsAlapszolgDij
                    Dim oKSzDij As New sclsKulonszolgDij
                    Dim oSzolgFelt As New sclsSzolgFelt

                    Dim oAlapSzolg As clsAlapszolg
                    gcolAlapSzolgok = New colboAlapszolg
                    ' Ids not starting with "A_" are reported and skipped; the VAT key is matched
                    ' by sAFAID and stays Nothing when no key has that id.
                    For Each oSzoSzolgaltatas In oInitData.listSzolgaltatas
                        If gIsAlapszolg(oSzoSzolgaltatas.sSzolgId) Then
                            oAlapSzolg = New clsAlapszolg
                            With oAlapSzolg
                                .sSzolgId = oSzoSzolgaltatas.sSzolgId
                                .sNev = oSzoSzolgaltatas.sNev
                                .sRovidNev = oSzoSzolgaltatas.sRovNev
                                .sAlapKSzolgok = oSzoSzolgaltatas.sAlapKSzolgok
                                .iKezelesiMod = oSzoSzolgaltatas.iKezelesiMod
                                .sErtelmezettRelacio = oSzoSzolgaltatas.sErtRelacio
                                ' An empty default relation becomes "M"; the same default is
                                ' applied to special services below.
                                If .sErtelmezettRelacio = "" Then
                                    .sErtelmezettRelacio = "M"
                                End If
                                .bEloreBerMentesitheto = oSzoSzolgaltatas.bEloreBerment
                                .sKezbSzolgId = oSzoSzolgaltatas.sKezbSzolgId
                                If Not String.IsNullOrEmpty(oSzoSzolgaltatas.sAFAId) Then
                                    .AFAKulcs = oInitData.listAFAKulcs.FirstOrDefault(Function(a) a.sAFAID = oSzoSzolgaltatas.sAFAId)
                                End If
                                gcolAlapSzolgok.Add(oAlapSzolg, .sSzolgId)
                            End With
                            oAlapSzolg = Nothing
                        Else
                            ssError = ssError & vbCrLf & "A(z) " & oSzoSzolgaltatas.sNev & " alapszolgáltatás azonosítója nem megfelelő!"
                        End If
                    Next

                    ' Starts empty on each run; every accepted special-service id except K_KNY
                    ' goes in now and is removed again when a fee row for it is loaded further
                    ' down.
                    mListOfKszDijNelkul = New List(Of String)

                    Dim oKulonszolg As clsKulonszolg
                    gcolKulonszolgok = New colboKulonszolg
                    ghashKulonszolgok = New Dictionary(Of String, colboKulonszolg)
                    ' First pass: creates every special service and stores it twice, under
                    ' "id#group" in gcolKulonszolgok and in the per-id bucket of
                    ' ghashKulonszolgok. Default, excluded and swap links need the complete set,
                    ' so they are resolved in a second pass.
                    For Each oSzoKulonSzolg In oInitData.listKulonSzolg
                        If gIsKulonszolg(oSzoKulonSzolg.sKSzolgId) Then
                            oKulonszolg = New clsKulonszolg
                            With oKulonszolg
                                .sTartKSz = oSzoKulonSzolg.sTartKSzolgok
                                .sKSzolgId = oSzoKulonSzolg.sKSzolgId
                                ' The same id appears once per group, so the Contains check keeps
                                ' the list free of repeats.
                                If Not mListOfKszDijNelkul.Contains(.sKSzolgId) AndAlso .sKSzolgId <> "K_KNY" Then
                                    mListOfKszDijNelkul.Add(.sKSzolgId)
                                End If
                                .sKSzolgKod = oSzoKulonSzolg.sKSzolgKod
                                .sNev = clsResManager.GetString(oSzoKulonSzolg.sKSzolgId)
                                .sGombNev = oSzoKulonSzolg.sGombNev
                                .sSzolgCsopKod = oSzoKulonSzolg.sSzolgCsopKod
                                .sCimDijKisero = oSzoKulonSzolg.sCimDijKisero
                                ' Needs gcolAlapSzolgok filled already: the group code must be a
                                ' prefix of some basic service id, otherwise a warning is added
                                ' but the service is still loaded.
                                If Not VanAlapSzolgPrefix(oSzoKulonSzolg.sSzolgCsopKod) Then
                                    ssError = ssError & vbCrLf & "A(z) " & .sNev & " különszolgáltatás csoportkódjához nincs megfelelő alapszolgáltatás!"
                                End If
                                .bAFAValtozhat = True
                                .iKezelesiMod = oSzoKulonSzolg.iKezelesiMod
                                .sErtRelacio = oSzoKulonSzolg.sErtRelacio
                                If .sErtRelacio = "" Then
                                    .sErtRelacio = "M"
                                End If
                                .sRovKod = oSzoKulonSzolg.sRovKod
                                ' Cleared here and set in the second pass, which needs every
                                ' special service in place first.
                                .AlapErtKSz = Nothing
                                gcolKulonszolgok.Add(oKulonszolg, .sKSzolgId & "#" & .sSzolgCsopKod)
                                Dim oKulonszolgs As colboKulonszolg
                                If ghashKulonszolgok.ContainsKey(oKulonszolg.sKSzolgId) Then
                                    oKulonszolgs = ghashKulonszolgok(oKulonszolg.sKSzolgId)
                                Else
                                    oKulonszolgs = New colboKulonszolg
                                    ghashKulonszolgok.Add(oKulonszolg.sKSzolgId, oKulonszolgs)
                                End If
                                If Not String.IsNullOrEmpty(oSzoKulonSzolg.sAFAId) Then
                                    .AFAKulcs = oInitData.listAFAKulcs.FirstOrDefault(Function(a) a.sAFAID = oSzoKulonSzolg.sAFAId)
                                End If
                                oKulonszolgs.Add(oKulonszolg, .sKSzolgId & "#" & .sSzolgCsopKod)
                                oKulonszolg = Nothing
                            End With
                        Else
                            ssError = ssError & vbCrLf & "A(z) " & oSzoKulonSzolg.sNev & " különszolgáltatás azonosítója nem megfelelő!"
                        End If
                    Next
                    'Alapértelmezett különszolgáltatások feltöltése
                    Dim oSzoKSz As sclsKulonSzolg
                    ' Second pass over the same rows. Default, excluded and swap services are
                    ' searched by group code, trying the full code and then shortening it by one
                    ' character while it is longer than two, e.g. A_175, A_17, A_1.
                    For Each oSzoKSz In oInitData.listKulonSzolg
                        ' Rows skipped in the first pass are skipped here too, so each indexer
                        ' lookup by this row's "id#group" targets an entry the first pass created.
                        If Not gIsKulonszolg(oSzoKSz.sKSzolgId) Then Continue For
                        If oSzoKSz.sAlapKSzolg <> "" Then
                            Try
                                oKulonszolg = Nothing
                                Dim sSzolgCsopKod As String = oSzoKSz.sSzolgCsopKod

                                ' Len > 2 stops before a two-character code, so "A_" alone is
                                ' never tried.
                                Do While Len(sSzolgCsopKod) > 2
                                    If gcolKulonszolgok.Eleme(oSzoKSz.sAlapKSzolg & "#" & sSzolgCsopKod) Then
                                        oKulonszolg = gcolKulonszolgok(oSzoKSz.sAlapKSzolg & "#" & sSzolgCsopKod)
                                        Exit Do
                                    End If
                                    sSzolgCsopKod = Mid$(sSzolgCsopKod, 1, Len(sSzolgCsopKod) - 1)
                                Loop
                                If oKulonszolg IsNot Nothing Then
                                    ' Links the found default to this row's own entry; when
                                    ' nothing matches, a warning is appended and the link stays
                                    ' Nothing. Exceptions in this block are swallowed.
                                    gcolKulonszolgok(oSzoKSz.sKSzolgId & "#" & oSzoKSz.sSzolgCsopKod).AlapErtKSz = oKulonszolg
                                    oKulonszolg = Nothing
                                Else
                                    ssError = ssError & vbCrLf & "Az " & oSzoKSz.sKSzolgId & "#" & oSzoKSz.sSzolgCsopKod & " " & oSzoKSz.sNev & " különszolgáltatás " & oSzoKSz.sAlapKSzolg & "#" & oSzoKSz.sSzolgCsopKod & " alapértelmezett különszolgáltatása nem szerepel a Különszolgáltatás kollekcióban. "
                                End If
                            Catch ex As Exception
                            End Try
                        Else
                            gcolKulonszolgok(oSzoKSz.sKSzolgId & "#" & oSzoKSz.sSzolgCsopKod).AlapErtKSz = Nothing
                        End If
                        ' sKizartKSzolgok is split by clsHalmaz into single ids, and each one is
                        ' resolved against this row's group.
                        Dim oHrcSzolgList As New clsHalmaz
                        oHrcSzolgList.ErtekStr = oSzoKSz.sKizartKSzolgok
                        Dim oKulonszolgs As New colboKulonszolg
                        For Each sK As Object In oHrcSzolgList
                            Try
                                oKulonszolg = Nothing
                                Dim sSzolgCsopKod As String = oSzoKSz.sSzolgCsopKod

                                Do While Len(sSzolgCsopKod) > 2
                                    If gcolKulonszolgok.Eleme(sK & "#" & sSzolgCsopKod) Then
                                        oKulonszolg = gcolKulonszolgok(sK & "#" & sSzolgCsopKod)
                                        Exit Do
                                    End If
                                    sSzolgCsopKod = Mid$(sSzolgCsopKod, 1, Len(sSzolgCsopKod) - 1)
                                Loop
                                ' Fallback when no prefix of this group has the id: take the first
                                ' entry with that id whose group starts with this row's group,
                                ' that is a more specific group. E.g. row group A_17 can pick
                                ' K_X#A_175.
                                If oKulonszolg Is Nothing Then
                                    For Each oKS As clsKulonszolg In gcolKulonszolgok.Values
                                        If oKS.sKSzolgId = sK Then
                                            If Left$(oKS.sSzolgCsopKod, Len(oSzoKSz.sSzolgCsopKod)) = oSzoKSz.sSzolgCsopKod Then
                                                oKulonszolg = oKS
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                                If Not oKulonszolg Is Nothing Then
                                    ' Keyed by the bare id, so the row's excluded set holds one
                                    ' entry per id.
                                    oKulonszolgs.Add(oKulonszolg, sK)
                                    oKulonszolg = Nothing
                                Else
                                    ssError = ssError & vbCrLf & "Az " & oSzoKSz.sKSzolgId & "#" & oSzoKSz.sSzolgCsopKod & " " & oSzoKSz.sNev & " különszolgáltatás " & sK & "#" & oSzoKSz.sSzolgCsopKod & " kizárt " & "különszolgáltatása nem szerepel a Különszolgáltatás kollekcióban. "
                                    Err.Clear()
                                End If
                            Catch ex As Exception
                            End Try
                        Next

                        ' Installs the excluded set even when it is empty; the swap ids then go
                        ' through the identical search into a fresh collection.
                        gcolKulonszolgok(oSzoKSz.sKSzolgId & "#" & oSzoKSz.sSzolgCsopKod).SetKizartKSzolgok(oKulonszolgs)
                        oKulonszolgs = Nothing
                        'csere különszolgáltatások
                        oHrcSzolgList.ErtekStr = oSzoKSz.sCsereKSzolgok
                        oKulonszolgs = New colboKulonszolg
                        For Each sK As Object In oHrcSzolgList
                            Try
                                oKulonszolg = Nothing
                                Dim sSzolgCsopKod As String = oSzoKSz.sSzolgCsopKod

                                Do While Len(sSzolgCsopKod) > 2
                                    If gcolKulonszolgok.Eleme(sK & "#" & sSzolgCsopKod) Then
                                        oKulonszolg = gcolKulonszolgok(sK & "#" & sSzolgCsopKod)
                                        Exit Do
                                    End If
                                    sSzolgCsopKod = Mid$(sSzolgCsopKod, 1, Len(sSzolgCsopKod) - 1)
                                Loop
                                If oKulonszolg Is Nothing Then
                                    For Each oKS As clsKulonszolg In gcolKulonszolgok.Values
                                        If oKS.sKSzolgId = sK Then
                                            If Left$(oKS.sSzolgCsopKod, Len(oSzoKSz.sSzolgCsopKod)) = oSzoKSz.sSzolgCsopKod Then
                                                oKulonszolg = oKS
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                                If Not oKulonszolg Is Nothing Then
                                    oKulonszolgs.Add(oKulonszolg, sK)
                                    oKulonszolg = Nothing
                                Else
                                    ssError = ssError & vbCrLf & "Az " & oSzoKSz.sKSzolgId & "#" & oSzoKSz.sSzolgCsopKod & " " & oSzoKSz.sNev & " különszolgáltatás " & sK & "#" & oSzoKSz.sSzolgCsopKod & " csere " & "különszolgáltatása nem szerepel a Különszolgáltatás kollekcióban. "
                                    Err.Clear()
                                End If
                            Catch ex As Exception
                            End Try
                        Next

                        ' Swap services are stored the same way as the excluded ones; unresolved
                        ' ids only add warning text.
                        gcolKulonszolgok(oSzoKSz.sKSzolgId & "#" & oSzoKSz.sSzolgCsopKod).SetCsereKSzolgok(oKulonszolgs)
                        oKulonszolgs = Nothing
                        oHrcSzolgList = Nothing
                        oSzoKSz = Nothing
                    Next

                    Dim oSzolgValtozat As clsSzolgValtozat
                    gcolSzolgValtozatok = New colboSzolgValtozat
                    ' Variants need both basic and special services loaded. Ids not starting with
                    ' "V_" are skipped without a warning, unlike the other kinds.
                    For Each oSzoSzolgValtozat In oInitData.listSzolgValtozat
                        If gIsSzolgValtozat(oSzoSzolgValtozat.sValtozatId) Then
                            oSzolgValtozat = New clsSzolgValtozat
                            With oSzolgValtozat
                                .sValtozatId = oSzoSzolgValtozat.sValtozatId
                                .sNev = clsResManager.GetString(oSzoSzolgValtozat.sValtozatId)
                                .bKezb = oSzoSzolgValtozat.bKezbAdatrogz
                                .bFP = oSzoSzolgValtozat.bFpAdatrogz
                                .bGP = oSzoSzolgValtozat.bGpAdatrogz
                                .iSorrend = oSzoSzolgValtozat.iSorrend
                                ' A missing basic service leaves AlapSzolg Nothing silently; the
                                ' default special service is then never linked, because the check
                                ' below needs AlapSzolg.
                                Try
                                    .AlapSzolg = gcolAlapSzolgok(oSzoSzolgValtozat.sSzolg)
                                Catch ex As Exception
                                End Try

                                If oSzoSzolgValtozat.sAlapKSzolg = "" Then
                                    .AlapErtKSz = Nothing
                                Else
                                    ' Takes the first special service with the default id whose
                                    ' group code is a prefix of the variant's basic service id.
                                    For Each oKSzolg In gcolKulonszolgok.Values
                                        If StrComp(oKSzolg.sKSzolgId, oSzoSzolgValtozat.sAlapKSzolg) = 0 Then
                                            If .AlapSzolg IsNot Nothing AndAlso InStr(1, .AlapSzolg.sSzolgId, oKSzolg.sSzolgCsopKod) = 1 Then
                                                Try
                                                    .AlapErtKSz = gcolKulonszolgok(oKSzolg.sKSzolgId & "#" & oKSzolg.sSzolgCsopKod)
                                                    Exit For
                                                Catch ex As Exception
                                                    ssError = ssError & vbCrLf & "Az " & oKSzolg.sKSzolgId & " " & oKSzolg.sSzolgCsopKod & " különszolgáltatás nem szerepel a Különszolgáltatás kollekcióban."
                                                    Exit For
                                                End Try
                                            End If
                                        End If
                                    Next 'oKSzolg
                                End If
                                'itt jön a különszolgáltatások figyelembe vétele
                                Dim oKulonszolgs As New colboKulonszolg
                                Dim oValKSzolgok As New clsHalmaz
                                oValKSzolgok.HozzaAdStr(oSzoSzolgValtozat.sValKSzolgok)
                                ' sValKSzolgok is split into single ids, and each is resolved with
                                ' GetKulonSzolg against the variant's basic service. GetKulonSzolg
                                ' clears its message first, so an empty message means a hit and
                                ' the service is added under its id; otherwise only the message is
                                ' appended.
                                For Each sVK As Object In oValKSzolgok
                                    oKulonszolg = GetKulonSzolg(oSzoSzolgValtozat.sSzolg, sVK, ssUzKezSzolg)
                                    If ssUzKezSzolg = "" Then
                                        oKulonszolgs.Add(oKulonszolg, oKulonszolg.sKSzolgId)
                                    Else
                                        ssError = ssError & ssUzKezSzolg
                                    End If
                                Next
                                .colKulonSzolg = oKulonszolgs
                                oKulonszolgs = Nothing
                                oValKSzolgok = Nothing
                                gcolSzolgValtozatok.Add(oSzolgValtozat, .sValtozatId)
                            End With
                        End If
                    Next
                    'Alapszolgáltatáshoz kötött különszolgáltatások listája
                    For Each oAlapSzolg In gcolAlapSzolgok.Values
                        ' Resolves the comma-separated sAlapKSzolgok of each basic service to
                        ' special services whose group is a prefix of the service id; ids without
                        ' such a service are reported.
                        If oAlapSzolg.sAlapKSzolgok <> "" Then
                            With oAlapSzolg
                                .colAlapKszolgok = New colboKulonszolg
                                Dim bTalalt As Boolean = False
                                For Each sAlapKSz As String In oAlapSzolg.sAlapKSzolgok.Split(","c)
                                    bTalalt = False
                                    For Each oKSzolg In gcolKulonszolgok.Values
                                        If oKSzolg.sKSzolgId = sAlapKSz Then
                                            If InStr(1, .sSzolgId, oKSzolg.sSzolgCsopKod) = 1 Then
                                                oAlapSzolg.colAlapKszolgok.Add(gcolKulonszolgok(oKSzolg.sKSzolgId & "#" & oKSzolg.sSzolgCsopKod), oKSzolg.sKSzolgId)
                                                bTalalt = True
                                                Exit For
                                            End If
                                        End If
                                    Next 'oKSzolg
                                    If Not bTalalt Then
                                        ssError = ssError & vbCrLf & "Az " & sAlapKSz & " különszolgáltatás nem szerepel a különszolgáltatás kollekcióban a(z) " & .sSzolgId & " szolgáltatáshoz!"
                                    End If
                                Next 'sAlapKSz
                            End With
                        End If
                    Next 'oAlapSzolg

                    Dim oPostaiTermek As clsPostaiTermek
                    gcolPostaiTermekek = New colboPostaiTermek
                    ' Products are copied as they come; the product's group code is stored in
                    ' sSzolgId.
                    For Each oSzoPostaiTermek In oInitData.listPostaiTermek
                        oPostaiTermek = New clsPostaiTermek
                        With oPostaiTermek
                            .sNev = oSzoPostaiTermek.sNev
                            .sRovidNev = oSzoPostaiTermek.sRovNev
                            .sPTermekId = oSzoPostaiTermek.sPTermekId
                            .bFpAdatrogz = oSzoPostaiTermek.bFpAdatrogz
                            .bGpAdatrogz = oSzoPostaiTermek.bGpAdatrogz
                            .iSorrend = oSzoPostaiTermek.iSorrend
                            .sSzolgId = oSzoPostaiTermek.sSzolgCsop
                            gcolPostaiTermekek.Add(oPostaiTermek, .sPTermekId)
                        End With
                        oPostaiTermek = Nothing
                    Next
                    ' Fee and lookup rows are stored under "#" plus their GetKey; the lookup
                    ' helpers below build keys with that prefix, e.g. GetSzolgParam uses
                    ' "#id#group#name".
                    gsocolSzolgParam = New colBase()
                    For Each oSzoszolgParam In oInitData.listSzolgParam
                        gsocolSzolgParam.Add(oSzoszolgParam, "#" & oSzoszolgParam.GetKey)
                    Next
                    gsocolAlapSzolgDij = New colBase()
                    For Each oASzDij In oInitData.listAlapszolgDij
                        gsocolAlapSzolgDij.Add(oASzDij, "#" & oASzDij.GetKey)
                    Next

                    gsocolSzorzosDij = New colBase
                    Dim oSzorzos As sclsSzorzosDij
                    For Each oSzorzos In oInitData.listSzorzosDij
                        gsocolSzorzosDij.Add(oSzorzos, "#" & oSzorzos.GetKey)
                        ' Each fee table removes the ids it covers from mListOfKszDijNelkul, so
                        ' after the three tables only ids without any fee row are left.
                        If mListOfKszDijNelkul.Contains(oSzorzos.sSzolg) Then
                            mListOfKszDijNelkul.Remove(oSzorzos.sSzolg)
                        End If
                    Next

                    gsocolKulonszolgDij = New colBase
                    ghashKulonszolgDij = New Dictionary(Of String, colBase)
                    Dim colKSzDij As colBase

                    ' Each special-service fee row goes both into the flat collection and into the
                    ' bucket for its sSzolg, which is created on first use.
                    For Each oKSzDij In oInitData.listKulonszolgDij
                        gsocolKulonszolgDij.Add(oKSzDij, "#" & oKSzDij.GetKey)
                        If ghashKulonszolgDij.ContainsKey(oKSzDij.sSzolg) Then
                            colKSzDij = ghashKulonszolgDij(oKSzDij.sSzolg)
                        Else
                            colKSzDij = New colBase
                            ghashKulonszolgDij(oKSzDij.sSzolg) = colKSzDij
                        End If
                        colKSzDij.Add(oKSzDij, "#" & oKSzDij.GetKey)
                        If mListOfKszDijNelkul.Contains(oKSzDij.sSzolg) Then
                            mListOfKszDijNelkul.Remove(oKSzDij.sSzolg)
                        End If
                    Next

                    gsocolLepcsoDij = New colBase
                    Dim oLepcsDij As sclsLepcsosDij

                    For Each oLepcsDij In oInitData.listLepcsosDij
                        gsocolLepcsoDij.Add(oLepcsDij, "#" & oLepcsDij.GetKey)
                        If mListOfKszDijNelkul.Contains(oLepcsDij.sSzolg) Then
                            mListOfKszDijNelkul.Remove(oLepcsDij.sSzolg)
                        End If
                    Next

                    ' K_INV and K_PSZ are removed whatever the fee tables hold.
                    If mListOfKszDijNelkul.Contains("K_INV") Then mListOfKszDijNelkul.Remove("K_INV")
                    If mListOfKszDijNelkul.Contains("K_PSZ") Then mListOfKszDijNelkul.Remove("K_PSZ")

                    gsocolIranyitoszamok = New colBase
                    Dim oIsz As sclsIranyitoszam
                    For Each oIsz In oInitData.listIranyitoszam
                        gsocolIranyitoszamok.Add(oIsz, "#" & oIsz.GetKey)
                    Next

                    gsocolKorzetszamok = New colBase
                    Dim oKorzetSzam As ClsStr1.sclsKorzetSzam
                    For Each oKorzetSzam In oInitData.listKorzetszam
                        gsocolKorzetszamok.Add(oKorzetSzam, "#" & oKorzetSzam.GetKey)
                    Next

                    gsocolTipusXSzolg = New colBase
                    Dim oTipusXSzolg As ClsStr1.sclsTipusXSzolg
                    For Each oTipusXSzolg In oInitData.listTipusXSzolg
                        gsocolTipusXSzolg.Add(oTipusXSzolg, "#" & oTipusXSzolg.GetKey)
                    Next

                    gsocolBOFelsorolasok = New colBase
                    Dim oSzoBOFelsorolasok As ClsStr1.sclsBOFelsorolasok
                    For Each oSzoBOFelsorolasok In oInitData.listBOFelsorolasok
                        gsocolBOFelsorolasok.Add(oSzoBOFelsorolasok, "#" & oSzoBOFelsorolasok.GetKey)
                    Next

                    gsocolIdoablak = New colBase
                    Dim oSzoIdoablak As ClsStr1.sclsIdoablak
                    ' These five lists may be absent from the init data, and a Nothing list leaves
                    ' an empty collection; the lists above them are iterated without such a check.
                    If oInitData.listIdoablak IsNot Nothing Then
                        For Each oSzoIdoablak In oInitData.listIdoablak
                            gsocolIdoablak.Add(oSzoIdoablak, "#" & oSzoIdoablak.GetKey)
                        Next
                    End If

                    gsocolHulladek = New colBase
                    Dim oSzoHulladek As ClsStr1.sclsHulladek
                    If oInitData.listHulladek IsNot Nothing Then
                        For Each oSzoHulladek In oInitData.listHulladek
                            gsocolHulladek.Add(oSzoHulladek, "#" & oSzoHulladek.GetKey)
                        Next
                    End If

                    gsocolOrszag = New colBase
                    Dim oSzoOrszag As ClsStr1.sclsOrszag
                    If oInitData.listOrszag IsNot Nothing Then
                        For Each oSzoOrszag In oInitData.listOrszag
                            gsocolOrszag.Add(oSzoOrszag, "#" & oSzoOrszag.GetKey)
                        Next
                    End If

                    gsocolValuta = New colBase
                    Dim oSzoValuta As ClsStr1.sclsValuta
                    If oInitData.listValuta IsNot Nothing Then
                        For Each oSzoValuta In oInitData.listValuta
                            gsocolValuta.Add(oSzoValuta, "#" & oSzoValuta.GetKey)
                        Next
                    End If
                    gsocolValasztas = New colBase
                    Dim oSzoValasztas As ClsStr1.sclsValasztas
                    If oInitData.listValasztas IsNot Nothing Then
                        For Each oSzoValasztas In oInitData.listValasztas
                            gsocolValasztas.Add(oSzoValasztas, "#" & oSzoValasztas.GetKey)
                        Next
                    End If
                    ' Condition loading. Each init row carries up to five slots of code, value
                    ' limits, weight limits and payment; slots are read in order and the first
                    ' empty code ends the row.
                    gsoSzolgFeltetelFa = New clsTree
                    ' Recreated on every run, so the allowed delivery-place/extra pairs come only
                    ' from the conditions loaded here.
                    gsocolKszolgXKezbHelyExtraMegkotes = New Dictionary(Of String, HashSet(Of clsKezbHelyExtra))
                    Dim sFKod As String = ""
                    Dim sAE As String = ""
                    Dim sFE As String = ""
                    Dim sAS As String = ""
                    Dim sFS As String = ""
                    Dim sFiz As String = ""
                    Dim oSzoSzolgFelt As ClsStr1.sclsSzolgFelt
                    Dim oSzolgFeltetel As clsSzolgFeltetel = Nothing
                    Dim oFeltData As clsFeltData = Nothing
                    Dim lKey As Int64 = 0
                    gsocolSzolgFeltetel = New colboSzolgFeltetel
                    gsocolFeltData = New colboFeltData
                    Dim ssFiltData As String
                    Dim k As Int32
                    Dim bOK As Boolean
                    For Each oSzoSzolgFelt In oInitData.listSzolgFelt
                        bOK = False
                        For k = 1 To 5
                            Select Case k
                                Case 1
                                    sFKod = oSzoSzolgFelt.sFKod1
                                    sAE = oSzoSzolgFelt.dAE1
                                    sFE = oSzoSzolgFelt.dFE1
                                    sAS = oSzoSzolgFelt.dAS1
                                    sFS = oSzoSzolgFelt.dFS1
                                    sFiz = oSzoSzolgFelt.sFiz1
                                Case 2
                                    sFKod = oSzoSzolgFelt.sFKod2
                                    sAE = oSzoSzolgFelt.dAE2
                                    sFE = oSzoSzolgFelt.dFE2
                                    sAS = oSzoSzolgFelt.dAS2
                                    sFS = oSzoSzolgFelt.dFS2
                                    sFiz = oSzoSzolgFelt.sFiz2
                                Case 3
                                    sFKod = oSzoSzolgFelt.sFKod3
                                    sAE = oSzoSzolgFelt.dAE3
                                    sFE = oSzoSzolgFelt.dFE3
                                    sAS = oSzoSzolgFelt.dAS3
                                    sFS = oSzoSzolgFelt.dFS3
                                    sFiz = oSzoSzolgFelt.sFiz3
                                Case 4
                                    sFKod = oSzoSzolgFelt.sFKod4
                                    sAE = oSzoSzolgFelt.dAE4
                                    sFE = oSzoSzolgFelt.dFE4
                                    sAS = oSzoSzolgFelt.dAS4
                                    sFS = oSzoSzolgFelt.dFS4
                                    sFiz = oSzoSzolgFelt.sFiz4
                                Case 5
                                    sFKod = oSzoSzolgFelt.sFKod5
                                    sAE = oSzoSzolgFelt.dAE5
                                    sFE = oSzoSzolgFelt.dFE5
                                    sAS = oSzoSzolgFelt.dAS5
                                    sFS = oSzoSzolgFelt.dFS5
                                    sFiz = oSzoSzolgFelt.sFiz5
                            End Select
                            'ha a KEZCS-nél egy egyesített kezpp-csúszó van, akkor beszúrjuk a KEZPP-et előtte
                            If sFKod = "KEZPPCS" Then
                                ' KEZPPCS stands for two conditions. The first visit rewrites it
                                ' to KEZPP and steps k back so that Next reads the same slot
                                ' again; the second visit finds bOK set and emits KEZCS. E.g.
                                ' KEZPPCS in slot 2: k=2 gives KEZPP, k drops to 1, Next makes it
                                ' 2 again and KEZCS follows, then slot 3 is read.
                                If Not bOK Then 'Egyesével is kell tovább egy pár
                                    sFKod = "KEZPP"
                                    k = k - 1
                                    bOK = True
                                Else
                                    bOK = False
                                    sFKod = "KEZCS"
                                End If
                            End If

                            If sFKod <> "" Then
                                ' A fresh condition for each slot carries the row's service,
                                ' group, relation and country; the slot only decides its attribute
                                ' object.
                                oSzolgFeltetel = New clsSzolgFeltetel(oSzoSzolgFelt.sSzolg, oSzoSzolgFelt.sSzolgCsopKod, oSzoSzolgFelt.sRelacio, oSzoSzolgFelt.sOrszag)
                                ' The limits become text in this key, so two slots share one
                                ' attribute object only when code, all four limits and payment
                                ' match as text.
                                ssFiltData = "#" & sFKod & "#" & sAE & "#" & sFE & "#" & sAS & "#" & sFS & "#" & sFiz


                                If gsocolFeltData.Eleme(ssFiltData) Then
                                    oFeltData = gsocolFeltData(ssFiltData)
                                Else
                                    oFeltData = Nothing
                                End If
                                ' bOkK stays True for an attribute object found in the cache; only
                                ' a new object with an unknown code turns it False.
                                Dim bOkK As Boolean = True
                                If oFeltData Is Nothing Then
                                    ' A new attribute object starts with every text field empty;
                                    ' only the fields the code names are set, and the object is
                                    ' then shared by every later slot with the same key.
                                    oFeltData = New clsFeltData
                                    With oFeltData
                                        .dAlsoErtekhat = sAE
                                        .dAlsoSulyhat = sAS
                                        .dFelsoErtekhat = sFE
                                        .dFelsoSulyhat = sFS
                                        .sFizetesiMod = sFiz
                                        .sEgyseg = ""
                                        .sKedvezm = ""
                                        .sKezbIdo = ""
                                        .sVakValEll = ""
                                        .sSzalMod = ""
                                        .sSzlaTel = ""
                                        .sKezbesitesMod = ""
                                        .sExtraKezeles = ""
                                        .sBPUT0T1 = ""
                                        ' Maps the code to attribute fields; "def" keeps them all
                                        ' empty. Unknown codes fall to Case Else, and that slot's
                                        ' condition is dropped without a warning.
                                        Select Case sFKod
                                            Case "def"
                                            Case "PRINT" : .sSzalMod = "F" : .sKedvezm = "1"
                                            Case "PAKK" : .sSzalMod = "F" : .sKedvezm = "0"
                                            Case "VAKIRAS1" : .sVakValEll = "VAK1"
                                            Case "VAKIRAS0" : .sVakValEll = "VAK0"
                                                '--------------------Szallitasi mod-----------------------
                                            Case "SZLATEL1" : .sSzlaTel = "1" : .sBPUT0T1 = "0"
                                            Case "SZLATEL0" : .sSzlaTel = "0" : .sBPUT0T1 = "0"
                                                '--------------------Kezbesitesi idő-------------------
                                            Case "KEZBIDON" : .sKezbIdo = "N"
                                            Case "KEZBIDOS" : .sKezbIdo = "S"
                                            Case "KEZBIDOL" : .sKezbIdo = "L"
                                            Case "KEZBIDOP" : .sKezbIdo = "P"
                                                '---------------------Kedvezmenyek-----------------------
                                            Case "KEDVVAK0" : .sKedvezm = "1" : .sVakValEll = "VAK0"
                                            Case "KEDVVAK1" : .sKedvezm = "1" : .sVakValEll = "VAK1"
                                            Case "NOKEDVVAK0" : .sKedvezm = "0" : .sVakValEll = "VAK0"
                                            Case "NOKEDVVAK1" : .sKedvezm = "0" : .sVakValEll = "VAK1"
                                                '-------------------Szallitasi lehetosegek-------------------------
                                            Case "SZALLF" : .sSzalMod = "F"
                                            Case "SZALLL" : .sSzalMod = "L"
                                                '----------------------Egyseg feltetelek------------------
                                            Case "CZK" : .sEgyseg = "CZK"
                                            Case "NOK" : .sEgyseg = "NOK"
                                            Case "PLZ" : .sEgyseg = "PLZ"
                                            Case "PLN" : .sEgyseg = "PLN"
                                            Case "EUR" : .sEgyseg = "EUR"
                                            Case "EURVAKIRAS0" : .sEgyseg = "EUR" : .sVakValEll = "VAK0"
                                            Case "EURVAKIRAS1" : .sEgyseg = "EUR" : .sVakValEll = "VAK1"
                                            Case "CHF" : .sEgyseg = "CHF"
                                            Case "CHFVAKIRAS0" : .sEgyseg = "CHF" : .sVakValEll = "VAK0"
                                            Case "CHFVAKIRAS1" : .sEgyseg = "CHF" : .sVakValEll = "VAK1"
                                            Case "DEM" : .sEgyseg = "DEM"
                                            Case "DEMVAKIRAS0" : .sEgyseg = "DEM" : .sVakValEll = "VAK0"
                                            Case "DEMVAKIRAS1" : .sEgyseg = "DEM" : .sVakValEll = "VAK1"
                                            Case "FRF" : .sEgyseg = "FRF"
                                            Case "FRFVAKIRAS0" : .sEgyseg = "FRF" : .sVakValEll = "VAK0"
                                            Case "FRFVAKIRAS1" : .sEgyseg = "FRF" : .sVakValEll = "VAK1"
                                            Case "ATS" : .sEgyseg = "ATS"
                                            Case "ATSVAKIRAS0" : .sEgyseg = "ATS" : .sVakValEll = "VAK0"
                                            Case "ATSVAKIRAS1" : .sEgyseg = "ATS" : .sVakValEll = "VAK1"
                                            Case "DKK" : .sEgyseg = "DKK"
                                            Case "DKKVAKIRAS0" : .sEgyseg = "DKK" : .sVakValEll = "VAK0"
                                            Case "DKKVAKIRAS1" : .sEgyseg = "DKK" : .sVakValEll = "VAK1"
                                            Case "FIM" : .sEgyseg = "FIM"
                                            Case "FIMVAKIRAS0" : .sEgyseg = "FIM" : .sVakValEll = "VAK0"
                                            Case "FIMVAKIRAS1" : .sEgyseg = "FIM" : .sVakValEll = "VAK1"
                                            Case "NLG" : .sEgyseg = "NLG"
                                            Case "NLGVAKIRAS0" : .sEgyseg = "NLG" : .sVakValEll = "VAK0"
                                            Case "NLGVAKIRAS1" : .sEgyseg = "NLG" : .sVakValEll = "VAK1"
                                            Case "SEK" : .sEgyseg = "SEK"
                                            Case "SEKVAKIRAS0" : .sEgyseg = "SEK" : .sVakValEll = "VAK0"
                                            Case "SEKVAKIRAS1" : .sEgyseg = "SEK" : .sVakValEll = "VAK1"
                                            Case "USD" : .sEgyseg = "USD"
                                            Case "USDVAKIRAS0" : .sEgyseg = "USD" : .sVakValEll = "VAK0"
                                            Case "USDVAKIRAS1" : .sEgyseg = "USD" : .sVakValEll = "VAK1"
                                                '_______________A feltétel kódban különbséget kell tenni az "eutól" illetve európa prémium szállítás között!!!
                                                '_______________Az eutól-hoz "EUGUT", illetve a prémiumhoz "EUGPR" feltételt kell rendelni!!!
                                            Case "EUGUT" : .sEgyseg = "EUG" : .sSzalMod = "UT"
                                            Case "EUGUTVAKIRAS0" : .sEgyseg = "EUG" : .sSzalMod = "UT" : .sVakValEll = "VAK0"
                                            Case "EUGUTVAKIRAS1" : .sEgyseg = "EUG" : .sSzalMod = "UT" : .sVakValEll = "VAK1"
                                            Case "EUGPR" : .sEgyseg = "EUG" : .sSzalMod = "PR"
                                            Case "EUGPRVAKIRAS0" : .sEgyseg = "EUG" : .sSzalMod = "PR" : .sVakValEll = "VAK0"
                                            Case "EUGPRVAKIRAS1" : .sEgyseg = "EUG" : .sSzalMod = "PR" : .sVakValEll = "VAK1"
                                            Case "EUGHK" : .sEgyseg = "EUG" : .sSzalMod = "HK"
                                            Case "EUGHKVAKIRAS0" : .sEgyseg = "EUG" : .sSzalMod = "HK" : .sVakValEll = "VAK0"
                                            Case "EUGHKVAKIRAS1" : .sEgyseg = "EUG" : .sSzalMod = "HK" : .sVakValEll = "VAK1"

                                            Case "VALUTA0" : .sVakValEll = "VALELL0"
                                            Case "VALUTA1" : .sVakValEll = "VALELL1"

                                            ' The last character of the code becomes the discount
                                            ' value, e.g. DME4 gives "4".
                                            Case "DME1", "DME2", "DME3" : .sKedvezm = Microsoft.VisualBasic.Right(sFKod, 1)
                                            Case "DME4", "DME5", "DME6", "DME7" : .sKedvezm = Microsoft.VisualBasic.Right(sFKod, 1)
                                            Case "KEZPMEXTRA0"
                                                .sKezbesitesMod = "PM"
                                                .sExtraKezeles = "0"
                                            Case "KEZHAEXTRA0"
                                                .sKezbesitesMod = "HA"
                                                .sExtraKezeles = "0"
                                            Case "KEZRAEXTRA0"
                                                .sKezbesitesMod = "RA"
                                                .sExtraKezeles = "0"
                                            Case "KEZPPEXTRA0"
                                                .sKezbesitesMod = "PP"
                                                .sExtraKezeles = "0"
                                            Case "KEZCSEXTRA0"
                                                .sKezbesitesMod = "CS"
                                                .sExtraKezeles = "0"
                                            Case "KEZPMEXTRA1"
                                                .sKezbesitesMod = "PM"
                                                .sExtraKezeles = "1"
                                            Case "KEZHAEXTRA1"
                                                .sKezbesitesMod = "HA"
                                                .sExtraKezeles = "1"
                                            Case "KEZRAEXTRA1"
                                                .sKezbesitesMod = "RA"
                                                .sExtraKezeles = "1"
                                            Case "KEZPPEXTRA1"
                                                .sKezbesitesMod = "PP"
                                                .sExtraKezeles = "1"
                                            Case "KEZCSEXTRA1"
                                                .sKezbesitesMod = "CS"
                                                .sExtraKezeles = "1"
                                            Case "KEZPM"
                                                .sKezbesitesMod = "PM"
                                                .sExtraKezeles = ""
                                            Case "KEZHA"
                                                .sKezbesitesMod = "HA"
                                                .sExtraKezeles = ""
                                            Case "KEZRA"
                                                .sKezbesitesMod = "RA"
                                                .sExtraKezeles = ""
                                            Case "KEZPP"
                                                .sKezbesitesMod = "PP"
                                                .sExtraKezeles = ""
                                            Case "KEZCS"
                                                .sKezbesitesMod = "CS"
                                                .sExtraKezeles = ""
                                            Case "EXTRA0"
                                                .sKezbesitesMod = ""
                                                .sExtraKezeles = "0"
                                            Case "EXTRA1"
                                                .sKezbesitesMod = ""
                                                .sExtraKezeles = "1"
                                                '-------------------Vinkónal T0,T1 vonal feltétel miatt kell-------------------------
                                            Case "T0T1"
                                                .sBPUT0T1 = "1"

                                            Case Else
                                                bOkK = False
                                        End Select
                                    End With
                                    ' Only known codes are cached and register their
                                    ' delivery-place/extra pair; the pair is registered again for
                                    ' the condition below, into the same set.
                                    If bOkK Then
                                        gsocolFeltData.Add(oFeltData, ssFiltData)
                                        AddKszolgErtelmezettKezbHelyExtraEseten(oSzolgFeltetel.sSzolg, oSzolgFeltetel.sSzolgCsopKod, oFeltData.sKezbesitesMod, oFeltData.sExtraKezeles)
                                    End If
                                End If
                                If bOkK Then
                                    oSzolgFeltetel.oFeltData = oFeltData
                                    lKey = lKey + 1
                                    ' Keys run 1, 2, 3… across all rows, so every condition gets a
                                    ' distinct key.
                                    gsocolSzolgFeltetel.Add(oSzolgFeltetel, lKey.ToString)

                                    AddKszolgErtelmezettKezbHelyExtraEseten(oSzolgFeltetel.sSzolg, oSzolgFeltetel.sSzolgCsopKod, oFeltData.sKezbesitesMod, oFeltData.sExtraKezeles)

                                End If
                                ' Both references are reset so the next slot starts clean.
                                oFeltData = Nothing
                                oSzolgFeltetel = Nothing
                            Else
                                Exit For
                            End If
                        Next
                    Next
                    'Grrrr ehhez kell ez is
                    oSzolgFeltetel = New clsSzolgFeltetel("K_KNY", "A_175", "B", "")
                    ' Two fixed K_KNY conditions for groups A_175 and A_176, relation "B",
                    ' delivery mode CS. The key follows the loop's format, so an identical
                    ' attribute object built above is reused instead of created again.
                    ssFiltData = "#KEZCS#0#0#0#0#"
                    If gsocolFeltData.Eleme(ssFiltData) Then
                        oFeltData = gsocolFeltData(ssFiltData)
                    Else
                        oFeltData = New clsFeltData
                        With oFeltData
                            .dAlsoErtekhat = 0
                            .dAlsoSulyhat = 0
                            .dFelsoErtekhat = 0
                            .dFelsoSulyhat = 0
                            .sFizetesiMod = ""
                            .sEgyseg = ""
                            .sKedvezm = ""
                            .sKezbIdo = ""
                            .sVakValEll = ""
                            .sSzalMod = ""
                            .sSzlaTel = ""
                            .sKezbesitesMod = "CS"
                            .sExtraKezeles = ""
                            .sBPUT0T1 = ""
                            gsocolFeltData.Add(oFeltData, ssFiltData)
                        End With
                    End If
                    oSzolgFeltetel.oFeltData = oFeltData
                    lKey = lKey + 1
                    gsocolSzolgFeltetel.Add(oSzolgFeltetel, lKey.ToString)

                    AddKszolgErtelmezettKezbHelyExtraEseten(oSzolgFeltetel.sSzolg, oSzolgFeltetel.sSzolgCsopKod, oFeltData.sKezbesitesMod, oFeltData.sExtraKezeles)

                    oSzolgFeltetel = New clsSzolgFeltetel("K_KNY", "A_176", "B", "")
                    ssFiltData = "#KEZCS#0#0#0#0#"
                    If gsocolFeltData.Eleme(ssFiltData) Then
                        oFeltData = gsocolFeltData(ssFiltData)
                    Else
                        oFeltData = New clsFeltData
                        With oFeltData
                            .dAlsoErtekhat = 0
                            .dAlsoSulyhat = 0
                            .dFelsoErtekhat = 0
                            .dFelsoSulyhat = 0
                            .sFizetesiMod = ""
                            .sEgyseg = ""
                            .sKedvezm = ""
                            .sKezbIdo = ""
                            .sVakValEll = ""
                            .sSzalMod = ""
                            .sSzlaTel = ""
                            .sKezbesitesMod = "CS"
                            .sExtraKezeles = ""
                            .sBPUT0T1 = ""
                            gsocolFeltData.Add(oFeltData, ssFiltData)
                        End With
                    End If
                    oSzolgFeltetel.oFeltData = oFeltData
                    lKey = lKey + 1
                    gsocolSzolgFeltetel.Add(oSzolgFeltetel, lKey.ToString)
                    AddKszolgErtelmezettKezbHelyExtraEseten(oSzolgFeltetel.sSzolg, oSzolgFeltetel.sSzolgCsopKod, oFeltData.sKezbesitesMod, oFeltData.sExtraKezeles)

                    ' When conditions exist, each is placed in the tree under its path; a blank
                    ' relation becomes "K" first.
                    If gsocolSzolgFeltetel.Count = 0 Then
                        ssError = ssError & clsResManager.GetString(115)
                    Else
                        For Each oSzolgFeltetel In gsocolSzolgFeltetel.Values
                            If oSzolgFeltetel.sRelacio = "" Then oSzolgFeltetel.sRelacio = "K"
                            Dim oNodeData As New List(Of String)
                            ' A blank group is stored as "X"; a condition with a country always
                            ' sits under relation "K" whatever its own relation.
                            If Trim(oSzolgFeltetel.sSzolgCsopKod) = "" Then
                                oNodeData.Add("X")
                            Else
                                oNodeData.Add(oSzolgFeltetel.sSzolgCsopKod)
                            End If
                            oNodeData.Add(oSzolgFeltetel.sSzolg)
                            If Trim(oSzolgFeltetel.sOrszag) <> "" Then
                                oNodeData.Add("K")
                            Else
                                oNodeData.Add(oSzolgFeltetel.sRelacio)
                            End If
                            oNodeData.Add(oSzolgFeltetel.sOrszag)
                            oNodeData.Add(oSzolgFeltetel.sKedvezm)
                            oNodeData.Add(oSzolgFeltetel.sSzalMod)
                            oNodeData.Add(oSzolgFeltetel.sVakValEll)
                            oNodeData.Add(oSzolgFeltetel.sSzlaTel)
                            oNodeData.Add(oSzolgFeltetel.sKezbIdo)
                            oNodeData.Add(oSzolgFeltetel.sEgyseg)
                            oNodeData.Add(oSzolgFeltetel.sKezbesitesMod)
                            oNodeData.Add(oSzolgFeltetel.sExtraKezeles)
                            oNodeData.Add(oSzolgFeltetel.sBPUT0T1)
                            ' The path has 13 items: group, service, relation, country and nine
                            ' attribute values; SetMatchingAlg below receives a list of the same
                            ' length.
                            gsoSzolgFeltetelFa.Add(oNodeData, oSzolgFeltetel)
                            oNodeData = Nothing
                        Next
                        oSzolgFeltetel = Nothing
                        ' One entry per path level; only the first level, the group, is tagged
                        ' "SZOLGCSOPORT" and the others stay empty.
                        Dim oMatchingData As New List(Of String)
                        oMatchingData.Add("SZOLGCSOPORT")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        oMatchingData.Add("")
                        gsoSzolgFeltetelFa.SetMatchingAlg(oMatchingData)
                        oMatchingData = Nothing
                        oSzolgFeltetel = Nothing
                    End If

                End If

                ' Reached also after a non-forced repeat call, which leaves the flag True.
                mbInitialized = True
            Catch ex As Exception
                ' The message replaces the text rather than extending it, so warnings collected
                ' before the exception are lost.
                ssError = ex.Message
            End Try

            Return ssError
        End Function

        ''' <summary>
        ''' True when some basic service id starts with the given group code. InStr with an empty
        ''' search string returns the start position 1, so an empty code counts as present. Needs
        ''' gcolAlapSzolgok loaded; any exception yields False.
        ''' </summary>
        Private Shared Function VanAlapSzolgPrefix(ByRef sSzolgCsopKod As String) As Boolean
            Dim bVan As Boolean = False
            Try
                Dim oAlapSzolg As clsAlapszolg
                For Each oAlapSzolg In gcolAlapSzolgok.Values
                    If InStr(1, oAlapSzolg.sSzolgId, sSzolgCsopKod) = 1 Then
                        bVan = True
                        Exit For
                    End If
                Next
            Catch ex As Exception

            End Try
            Return bVan
        End Function

        ''' <summary>
        ''' Empties the catalogue collections and clears mbInitialized, so the next Initialize,
        ''' forced or not, rebuilds everything. The condition tree is dropped rather than emptied,
        ''' so gsoSzolgFeltetelFa is Nothing until then.
        ''' </summary>
        Public Shared Sub CleanUp()
            oKedvezmenyesKulonSzolgaltatasok = Nothing
            oKedvezmenyesSzolgaltatasokEFF = Nothing
            If gcolAlapSzolgok IsNot Nothing Then gcolAlapSzolgok.RemoveAll()
            If gcolKulonszolgok IsNot Nothing Then gcolKulonszolgok.RemoveAll()
            If gcolSzolgValtozatok IsNot Nothing Then gcolSzolgValtozatok.RemoveAll()
            If gcolPostaiTermekek IsNot Nothing Then gcolPostaiTermekek.RemoveAll()
            If gsocolSzolgParam IsNot Nothing Then gsocolSzolgParam.Clear()
            If gsocolIdoablak IsNot Nothing Then gsocolIdoablak.Clear()
            gsoSzolgFeltetelFa = Nothing
            If gsocolFeltData IsNot Nothing Then gsocolFeltData.RemoveAll()
            If gsocolSzolgFeltetel IsNot Nothing Then
                gsocolSzolgFeltetel.RemoveAll()
            End If
            If gsocolAlapSzolgDij IsNot Nothing Then
                gsocolAlapSzolgDij.Clear()
            End If
            If gsocolKulonszolgDij IsNot Nothing Then
                gsocolKulonszolgDij.Clear()
            End If
            mbInitialized = False
        End Sub
        ''' <summary>
        ''' Computes a special-service fee. KSzDijLekerdezes picks one fee row, and the row's limit
        ''' list selects a position in its fee list. Weight limits are used when both the row and
        ''' the request carry them, otherwise amount limits under the same rule, otherwise the row
        ''' must hold exactly one fee. A flag of "2" or "9" at the chosen position of sMegallFuggo,
        ''' or a negative fee, raises resource text 79. Returns True when a fee was set; errors are
        ''' re-raised with a method prefix.
        ''' </summary>
        Public Shared Function KulonszolgDij(ByRef oIgKulonszolg As clsIgKulonSzolg, ByVal vsoKulonszolgDij As ClsStr1.sclsKulonszolgDij, ByRef rdDij As Decimal, Optional ByRef rdErtekHatar As Decimal = 0, Optional ByRef rdSulyHatar As Decimal = 0, Optional ByVal lEgyeniSAPDarab As Long = 0) As Boolean
            Dim oKdSDij As ClsStr1.sclsKulonszolgDij
            Dim bTalalt As Boolean
            Dim iSor As Int16
            Dim sDK As clsHalmaz
            Dim sMK As clsHalmaz
            On Error GoTo Err_Handler
            If vsoKulonszolgDij.sSzolg = "" Then
                Throw New Exception(clsResManager.GetString(104))
            End If
            ' For a business package the request's fee type and delivery place are overwritten
            ' from the package before the row search, so both take part in matching.
            If Not oIgKulonszolg Is Nothing Then
                If TypeOf oIgKulonszolg.IgSzolg Is clsUzletiCsomag Then
                    vsoKulonszolgDij.sDijTipus = DirectCast(oIgKulonszolg.IgSzolg, clsUzletiCsomag).getDijTipusforDij
                    vsoKulonszolgDij.sKezbHely = DirectCast(oIgKulonszolg.IgSzolg, clsUzletiCsomag).sKezbesitesHelye
                End If
            End If
            ' The returned row drives everything below; its limit, fee and flag lists are parallel
            ' lists read position by position through clsHalmaz.
            oKdSDij = KSzDijLekerdezes(vsoKulonszolgDij)


            bTalalt = False
            Dim x1 As Int16
            sDK = New clsHalmaz
            sDK.Ismetleses = True
            sMK = New clsHalmaz
            sMK.Ismetleses = True
            If oKdSDij.sMegallFuggo <> "" Then
                sMK.ErtekStr = oKdSDij.sMegallFuggo
            End If
            Dim ssFV As String
            Dim bError As Boolean
            'Ha van súlykorlát a díjkalkulációban és a ügyintéző is ad meg súlyhatárt
            If oKdSDij.sSulyhatarok <> "" And vsoKulonszolgDij.sSulyhatarok <> "" Then
                Dim sShG As New clsHalmaz
                sShG.ErtekStr = oKdSDij.sSulyhatarok
                sDK.ErtekStr = oKdSDij.sDijak
                x1 = sShG.Szamossaga
                iSor = 1
                ' Walks the limits in order and stops at the first one not below the requested
                ' weight; that position picks the fee. E.g. limits 100,500 with fees 10,20,30:
                ' weight 200 stops at position 2 and gives 20, while weight 100 gives 10.
                Do While iSor <= x1
                    ssFV = vsoKulonszolgDij.sSulyhatarok
                    bError = False
                    If decodeDecimal(ssFV, bError) <= decodeDecimal(sShG.Elem(iSor, True), bError) Then
                        If sDK.Szamossaga >= iSor Then
                            If sMK.Szamossaga >= iSor Then
                                ' The flag at the same position as the chosen fee decides; a
                                ' shorter flag list leaves that position unchecked.
                                If sMK.Elem(iSor, bError) = "2" Or sMK.Elem(iSor, bError) = "9" Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                            End If
                            rdDij = decodeDecimal(sDK.Elem(iSor, True), bError)
                            If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                            ' A Decimal is never Nothing, so this guard always passes and the
                            ' reported limit is always written.
                            If Not IsNothing(rdSulyHatar) Then rdSulyHatar = decodeDecimal(IIf(sShG.Elem(iSor, True) = "", "0", sShG.Elem(iSor, True)), bError)

                            bTalalt = True
                        Else
                            Throw New Exception(String.Format(clsResManager.GetString(105), vsoKulonszolgDij.sSulyhatarok))
                        End If
                        Exit Do
                    End If
                    iSor = iSor + 1
                Loop
                ' Above the last limit: a fee list one longer than the limit list supplies its
                ' extra last fee, so weight 600 in the example above gives 30; equal lengths reuse
                ' the last fee; any other length raises resource text 105.
                If Not bTalalt Then
                    If sDK.Szamossaga > sShG.Szamossaga Then
                        If sMK.Szamossaga >= sShG.Szamossaga + 1 Then
                            If sMK.Elem(sShG.Szamossaga + 1, bError) = "2" Or sMK.Elem(sShG.Szamossaga + 1, bError) = "9" Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                        End If
                        rdDij = decodeDecimal(sDK.Elem(sShG.Szamossaga + 1, True), bError)
                        If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                        If Not IsNothing(rdSulyHatar) Then rdSulyHatar = decodeDecimal(IIf(sShG.Elem(sShG.Szamossaga + 1, True) = "", "0", sShG.Elem(sShG.Szamossaga + 1, True)), bError)

                        bTalalt = True
                    ElseIf sDK.Szamossaga = sShG.Szamossaga Then
                        If sMK.Szamossaga >= sShG.Szamossaga Then
                            If sMK.Elem(sShG.Szamossaga, bError) = "2" Or sMK.Elem(sShG.Szamossaga, bError) = "9" Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                        End If
                        rdDij = decodeDecimal(sDK.Elem(sShG.Szamossaga, True), bError)
                        If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                        If Not IsNothing(rdSulyHatar) Then rdSulyHatar = decodeDecimal(IIf(sShG.Elem(sShG.Szamossaga, True) = "", "0", sShG.Elem(sShG.Szamossaga, True)), bError)

                    Else
                        Throw New Exception(String.Format(clsResManager.GetString(105), vsoKulonszolgDij.sSulyhatarok))
                    End If
                End If


                sShG = Nothing
            ElseIf oKdSDij.sOsszeghatarok <> "" And vsoKulonszolgDij.sOsszeghatarok <> "" Then
                ' Same walk as the weight branch, applied to amount limits; a length mismatch
                ' raises resource text 106 instead.
                Dim sOHG As New clsHalmaz
                sOHG.ErtekStr = oKdSDij.sOsszeghatarok
                sDK.ErtekStr = oKdSDij.sDijak
                Dim x2 As Int16 = sOHG.Szamossaga
                iSor = 1
                Do While iSor <= x2
                    ssFV = vsoKulonszolgDij.sOsszeghatarok
                    bError = False
                    If decodeDecimal(ssFV, bError) <= decodeDecimal(sOHG.Elem(iSor, True), bError) Then
                        If sDK.Szamossaga >= iSor Then
                            If sMK.Szamossaga >= iSor Then
                                If sMK.Elem(iSor, bError) = "2" Or sMK.Elem(iSor, bError) = "9" Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                            End If
                            rdDij = decodeDecimal(sDK.Elem(iSor, True), bError)
                            If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                            If Not IsNothing(rdErtekHatar) Then rdErtekHatar = decodeDecimal(IIf(sOHG.Elem(iSor, True) = "", "0", sOHG.Elem(iSor, True)), bError)

                            bTalalt = True
                        Else
                            Throw New Exception(String.Format(clsResManager.GetString(106), vsoKulonszolgDij.sOsszeghatarok))
                        End If
                        Exit Do
                    End If
                    iSor = iSor + 1
                Loop
                If Not bTalalt Then
                    If sDK.Szamossaga > sOHG.Szamossaga Then
                        If sMK.Szamossaga >= sOHG.Szamossaga + 1 Then
                            If sMK.Elem(sOHG.Szamossaga + 1, bError) = "2" Or sMK.Elem(sOHG.Szamossaga + 1, bError) = "9" Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                        End If
                        rdDij = decodeDecimal(sDK.Elem(sOHG.Szamossaga + 1, True), bError)
                        If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                        If Not IsNothing(rdErtekHatar) Then rdErtekHatar = decodeDecimal(IIf(sOHG.Elem(sOHG.Szamossaga + 1, True) = "", "0", sOHG.Elem(sOHG.Szamossaga + 1, True)), bError)

                        bTalalt = True
                    ElseIf sDK.Szamossaga = sOHG.Szamossaga Then
                        If sMK.Szamossaga >= sOHG.Szamossaga Then
                            If sMK.Elem(sOHG.Szamossaga, bError) = "2" Or sMK.Elem(sOHG.Szamossaga, bError) = "9" Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                        End If
                        rdDij = decodeDecimal(sDK.Elem(sOHG.Szamossaga, True), bError)
                        If Not IsNothing(rdErtekHatar) Then rdErtekHatar = decodeDecimal(IIf(sOHG.Elem(sOHG.Szamossaga, True) = "", "0", sOHG.Elem(sOHG.Szamossaga, True)), bError)

                    Else
                        Throw New Exception(String.Format(clsResManager.GetString(106), vsoKulonszolgDij.sOsszeghatarok))
                    End If
                End If
                sOHG = Nothing
            Else
                ' Single-fee case: if the row has limits the request did not supply, or the row
                ' does not hold exactly one fee, resource text 101 is raised.
                If (oKdSDij.sSulyhatarok <> "" And vsoKulonszolgDij.sSulyhatarok = "") Or (oKdSDij.sOsszeghatarok <> "" And vsoKulonszolgDij.sOsszeghatarok = "") Then
                    Throw New Exception(clsResManager.GetString(101))
                End If
                sDK.ErtekStr = oKdSDij.sDijak
                If Not sDK.Szamossaga = 1 Then
                    Throw New Exception(clsResManager.GetString(101))
                End If
                If sMK.Szamossaga = 1 Then
                    If sMK.Elem(1, bError) = "2" Or sMK.Elem(1, bError) = "9" Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                End If
                rdDij = decodeDecimal(sDK.Elem(1, True), bError)
                If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))

                bTalalt = True
            End If
            sDK = Nothing

            ' For a foreign taxpayer the gross fee becomes net with the special service's own VAT
            ' key, falling back to the key of the parent's basic service.
            If IsKulfoldiAdoalany AndAlso oIgKulonszolg IsNot Nothing AndAlso oIgKulonszolg.KulonSzolg IsNot Nothing Then
                Dim oAFAKulcs As sclsAFAKulcs = oIgKulonszolg.KulonSzolg.AFAKulcs
                If oAFAKulcs Is Nothing Then
                    oAFAKulcs = oIgKulonszolg.IgSzolg.AlapSzolg.AFAKulcs
                End If
                rdDij = CalculateNetValue(rdDij, oAFAKulcs)
            End If

            Return bTalalt
' The Throws above land here through On Error; Err.Raise keeps number and source and prefixes the
' description with the method tag.
Err_Handler:
            Err.Raise(Err.Number, Err.Source, "modDij.KulonszolgDij } " & Err.Description)
            Return bTalalt
        End Function
        ''' <summary>
        ''' Computes a basic-service fee with the same limit walk as KulonszolgDij, but the branch
        ''' is chosen by the request alone: weight when it carries sSulyhatarok, else amount, else a
        ''' single fee. There is no sMegallFuggo check here. Returns True when a fee was set; errors
        ''' are re-raised with a method prefix.
        ''' </summary>
        Public Shared Function AlapszolgDij(ByRef oKuldemeny As clsKuldemeny, ByVal vsoAlapszolgDij As ClsStr1.sclsAlapszolgDij, ByRef rdDij As Decimal, Optional ByRef rdErtekHatar As Decimal = 0, Optional ByRef rdSulyHatar As Decimal = 0) As Boolean
            Dim sDK As New clsHalmaz(",", True)
            Dim oFeldolgDij As sclsAlapszolgDij
            Dim bTalalt As Boolean
            Dim iSor As Int16

            On Error GoTo Err_Handler
            If vsoAlapszolgDij.sSzolg = "" Then
                Throw New Exception(clsResManager.GetString(102))
            End If

            ' The shipment's fee type goes into sFelvPhTip, one of the wildcard criteria of
            ' ASzDijLekerdezes.
            If Not oKuldemeny Is Nothing Then
                vsoAlapszolgDij.sFelvPhTip = oKuldemeny.sDijTipus
            End If
            ' The row is searched once; every tier below comes from this single row.
            oFeldolgDij = ASzDijLekerdezes(vsoAlapszolgDij)
            bTalalt = False
            Dim x1 As Int16
            sDK = New clsHalmaz
            sDK.Ismetleses = True
            Dim bError As Boolean
            If vsoAlapszolgDij.sSulyhatarok <> "" Then
                Dim sShG As New clsHalmaz
                sShG.ErtekStr = oFeldolgDij.sSulyhatarok
                sDK.ErtekStr = oFeldolgDij.sDijak
                x1 = sShG.Szamossaga
                iSor = 1
                Do While iSor <= x1
                    bError = False
                    If decodeDecimal(vsoAlapszolgDij.sSulyhatarok, bError) <= decodeDecimal(sShG.Elem(iSor, bError), bError) Then
                        If sDK.Szamossaga >= iSor Then
                            rdDij = decodeDecimal(sDK.Elem(iSor, bError), bError)
                            If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                            If Not IsNothing(rdSulyHatar) Then rdSulyHatar = decodeDecimal(IIf(sShG.Elem(iSor, bError) = "", "0", sShG.Elem(iSor, bError)), bError)

                            bTalalt = True
                        Else
                            Throw New Exception(String.Format(clsResManager.GetString(105), vsoAlapszolgDij.sSulyhatarok))
                        End If
                        Exit Do
                    End If
                    iSor = iSor + 1
                Loop
                ' Above the last limit the same length rules apply: one extra fee is taken, equal
                ' lengths reuse the last fee, any other length raises resource text 105.
                If Not bTalalt Then
                    If sDK.Szamossaga > sShG.Szamossaga Then
                        rdDij = decodeDecimal(sDK.Elem(sShG.Szamossaga + 1, bError), bError)
                        If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                        If Not IsNothing(rdSulyHatar) Then rdSulyHatar = decodeDecimal(IIf(sShG.Elem(sShG.Szamossaga + 1, bError) = "", "0", sShG.Elem(sShG.Szamossaga + 1, bError)), bError)

                        bTalalt = True
                    ElseIf sDK.Szamossaga = sShG.Szamossaga Then
                        rdDij = decodeDecimal(sDK.Elem(sShG.Szamossaga, bError), bError)
                        If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                        If Not IsNothing(rdSulyHatar) Then rdSulyHatar = decodeDecimal(IIf(sShG.Elem(sShG.Szamossaga, bError) = "", "0", sShG.Elem(sShG.Szamossaga, bError)), bError)

                    Else
                        Throw New Exception(String.Format(clsResManager.GetString(105), vsoAlapszolgDij.sSulyhatarok))
                    End If
                End If


                sShG = Nothing
            ElseIf vsoAlapszolgDij.sOsszeghatarok <> "" Then
                Dim sOHG As New clsHalmaz
                sOHG.ErtekStr = oFeldolgDij.sOsszeghatarok
                sDK.ErtekStr = oFeldolgDij.sDijak
                Dim x2 As Int16 = sOHG.Szamossaga
                iSor = 1
                Do While iSor <= x2
                    bError = False
                    If decodeDecimal(vsoAlapszolgDij.sOsszeghatarok, bError) <= decodeDecimal(sOHG.Elem(iSor, bError), bError) Then
                        If sDK.Szamossaga >= iSor Then
                            rdDij = decodeDecimal(sDK.Elem(iSor, bError), bError)
                            If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                            If Not IsNothing(rdErtekHatar) Then rdErtekHatar = decodeDecimal(IIf(sOHG.Elem(iSor, bError) = "", "0", sOHG.Elem(iSor, bError)), bError)

                            bTalalt = True
                        Else
                            Throw New Exception(String.Format(clsResManager.GetString(106), vsoAlapszolgDij.sOsszeghatarok))
                        End If
                        Exit Do
                    End If
                    iSor = iSor + 1
                Loop
                If Not bTalalt Then
                    If sDK.Szamossaga > sOHG.Szamossaga Then
                        rdDij = decodeDecimal(sDK.Elem(sOHG.Szamossaga + 1, bError), bError)
                        If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                        If Not IsNothing(rdErtekHatar) Then rdErtekHatar = decodeDecimal(IIf(sOHG.Elem(sOHG.Szamossaga + 1, bError) = "", "0", sOHG.Elem(sOHG.Szamossaga + 1, bError)), bError)

                        bTalalt = True
                    ElseIf sDK.Szamossaga = sOHG.Szamossaga Then
                        rdDij = decodeDecimal(sDK.Elem(sOHG.Szamossaga, bError), bError)
                        If Not IsNothing(rdErtekHatar) Then rdErtekHatar = decodeDecimal(IIf(sOHG.Elem(sOHG.Szamossaga, bError) = "", "0", sOHG.Elem(sOHG.Szamossaga, bError)), bError)

                    Else
                        Throw New Exception(String.Format(clsResManager.GetString(106), vsoAlapszolgDij.sOsszeghatarok))
                    End If
                End If
                sOHG = Nothing
            Else
                sDK.ErtekStr = oFeldolgDij.sDijak
                If Not sDK.Szamossaga = 1 Then
                    Throw New Exception(clsResManager.GetString(101))
                End If
                rdDij = decodeDecimal(sDK.Elem(1, bError), bError)
                If rdDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))
                bTalalt = True
            End If
            sDK = Nothing

            ' Net conversion uses the shipment's basic-service VAT key only; without a shipment or
            ' basic service the gross fee stays.
            If IsKulfoldiAdoalany AndAlso oKuldemeny IsNot Nothing AndAlso oKuldemeny.AlapSzolg IsNot Nothing Then
                rdDij = CalculateNetValue(rdDij, oKuldemeny.AlapSzolg.AFAKulcs)
            End If

            Return bTalalt
Err_Handler:
            Err.Raise(Err.Number, Err.Source, "clsPBFGlobal.AlapszolgDij } " & Err.Description)
            Return bTalalt
        End Function

        ''' <summary>
        ''' Computes a stepped fee: a base amount plus a step fee for every started step above the
        ''' start value, then clamped to the minimum or maximum when those are non-zero. Accepts a
        ''' requested service or a requested special service; for the latter its parent service
        ''' supplies the business-package overrides. Returns True when a step fee or a clamp
        ''' applies.
        ''' </summary>
        Public Shared Function LepcsosDij(ByRef oIgSzolgOrIgKSzolg As Object, ByVal vsoLepcsosDij As ClsStr1.sclsLepcsosDij, ByVal vdErtek As Decimal, ByRef rdDij As Decimal, Optional ByVal vbAlapDij As Boolean = False, Optional ByRef rdErtekVagySulyHatar As Decimal = Nothing) As Boolean
            Dim oLepcsoDijak As ClsStr1.sclsLepcsosDij
            Dim oLepcsoDijBe As ClsStr1.sclsLepcsosDij
            Dim iLepcsok As Decimal
            Dim bLepcsos As Boolean = False
            Dim oRivalIgSzolg As clsIgenybevettSzolg = Nothing
            Dim oRivalIgKSz As clsIgKulonSzolg = Nothing

            On Error GoTo Err_Handler
            If vsoLepcsosDij.sSzolg = "" Then
                Throw New Exception(clsResManager.GetString(102))
            End If
            If TypeOf oIgSzolgOrIgKSzolg Is clsIgenybevettSzolg Then
                oRivalIgSzolg = DirectCast(oIgSzolgOrIgKSzolg, clsIgenybevettSzolg)
            ElseIf TypeOf oIgSzolgOrIgKSzolg Is clsIgKulonSzolg Then
                oRivalIgKSz = DirectCast(oIgSzolgOrIgKSzolg, clsIgKulonSzolg)
                oRivalIgSzolg = oRivalIgKSz.IgSzolg
            End If
            ' The business-package overrides are written into the request before the row search,
            ' so fee type and delivery place take part in matching.
            If Not oRivalIgSzolg Is Nothing Then
                If TypeOf oRivalIgSzolg Is clsUzletiCsomag Then
                    vsoLepcsosDij.sDijTipus = DirectCast(oRivalIgSzolg, clsUzletiCsomag).getDijTipusforDij
                    vsoLepcsosDij.sKezbHely = DirectCast(oRivalIgSzolg, clsUzletiCsomag).sKezbesitesHelye
                End If
            End If
            If Not oRivalIgSzolg Is Nothing Then
                oRivalIgSzolg.isMegallapodasTechnikai()
            End If
            oLepcsoDijBe = LepcsosDijLekerdezes(vsoLepcsosDij)
            oLepcsoDijak = oLepcsoDijBe

            ' Below the start value no step is charged: the fee is 0 and the reported limit is the
            ' start value itself.
            If vdErtek < oLepcsoDijak.dKezdoertek Then
                bLepcsos = False
                rdDij = 0
                If Not IsNothing(rdErtekVagySulyHatar) Then rdErtekVagySulyHatar = oLepcsoDijak.dKezdoertek
            Else
                bLepcsos = True
                'Csak tizedes rész van-e az értékben. Ha nincs akkor nem kell exponenciális lépésszám.
                iLepcsok = (vdErtek - oLepcsoDijak.dKezdoertek) / oLepcsoDijak.dLepcso
                ' Partial steps count as whole ones. E.g. start 100, step 50, value 220: 120/50 =
                ' 2.4 becomes 3, the reported limit is 250 and the fee is base + 3 × step fee. A
                ' value equal to the start gives 0 steps and the bare base. A zero step raises
                ' DivideByZeroException, which the handler re-raises.
                If iLepcsok <> Int(iLepcsok) Then
                    iLepcsok = Int(iLepcsok) + 1
                End If
                If Not IsNothing(rdErtekVagySulyHatar) Then rdErtekVagySulyHatar = oLepcsoDijak.dKezdoertek + (iLepcsok * (oLepcsoDijak.dLepcso))
                If Not oRivalIgKSz Is Nothing Then
                    Dim vdKezdErtek As Decimal = (oLepcsoDijBe.dKezdoertek + ((iLepcsok - 1) * oLepcsoDijBe.dLepcso)) - 1
                    Dim vdVegErtek As Decimal = oLepcsoDijBe.dKezdoertek + (iLepcsok * (oLepcsoDijBe.dLepcso))
                End If
                rdDij = oLepcsoDijak.dAlap + (iLepcsok * (oLepcsoDijak.dLepcsoDij))
                If oLepcsoDijak.dAlap < 0 Or oLepcsoDijak.dLepcsoDij < 0 Then Throw New Exception(String.Format(clsResManager.GetString(79)))

            End If

            ' The minimum is checked first, and a fee raised to it, even the 0 from below the
            ' start, makes the result True. The maximum is only checked when the minimum did not
            ' apply.
            If oLepcsoDijak.dMinimum <> 0 And rdDij < oLepcsoDijak.dMinimum Then
                rdDij = oLepcsoDijak.dMinimum
                bLepcsos = True
            ElseIf oLepcsoDijak.dMaximum <> 0 And rdDij > oLepcsoDijak.dMaximum Then
                rdDij = oLepcsoDijak.dMaximum
                bLepcsos = True
            End If
            oLepcsoDijak = Nothing
            ' Net conversion picks the VAT key by the type passed in: a special service falls back
            ' to its parent's basic-service key, a requested service uses its own basic-service
            ' key.
            If IsKulfoldiAdoalany AndAlso Not oIgSzolgOrIgKSzolg Is Nothing Then
                If TypeOf oIgSzolgOrIgKSzolg Is clsIgKulonSzolg Then
                    Dim oIgKSz As clsIgKulonSzolg = DirectCast(oIgSzolgOrIgKSzolg, clsIgKulonSzolg)
                    Dim oAFAKulcs As sclsAFAKulcs = oIgKSz.KulonSzolg.AFAKulcs
                    If oAFAKulcs Is Nothing Then
                        oAFAKulcs = oIgKSz.IgSzolg.AlapSzolg.AFAKulcs
                    End If
                    rdDij = CalculateNetValue(rdDij, oAFAKulcs)
                ElseIf TypeOf oIgSzolgOrIgKSzolg Is clsIgenybevettSzolg Then
                    rdDij = CalculateNetValue(rdDij, DirectCast(oIgSzolgOrIgKSzolg, clsIgenybevettSzolg).AlapSzolg.AFAKulcs)
                End If
            End If
            Return bLepcsos
Err_Handler:
            Err.Raise(Err.Number, Err.Source, "modDij.LepcsosDij } " & Err.Description)
            Return bLepcsos
        End Function

        ''' <summary>
        ''' Computes a multiplier fee: sSzorzando chooses the base and dSzorzo multiplies it. For a
        ''' special service the base comes from its parent, "ALAPDIJ" the discount-free basic fee
        ''' and "TELJESDIJ" the full fee; for a requested service the incoming rdDij is the base in
        ''' both cases. Any other sSzorzando or argument type leaves the base 0. E.g. multiplier 0.1
        ''' on a base of 2000 gives 200. A multiplier of -1 raises resource text 79 after the fee is
        ''' written. No net conversion happens here.
        ''' </summary>
        Public Shared Function SzorzosDij(ByRef oIgSzolgOrIgKSzolg As Object, ByVal vsoSzorzosDij As ClsStr1.sclsSzorzosDij, ByRef rdDij As Decimal) As Boolean
            Dim oSzorzoDijBe, oSzorzoDij As ClsStr1.sclsSzorzosDij
            Dim oRivalIgSzolg As clsIgenybevettSzolg = Nothing
            Dim oRivalIgKSz As clsIgKulonSzolg = Nothing
            Dim nSzamlalapja As Decimal
            On Error GoTo Err_Handler
            If TypeOf oIgSzolgOrIgKSzolg Is clsIgenybevettSzolg Then
                oRivalIgSzolg = DirectCast(oIgSzolgOrIgKSzolg, clsIgenybevettSzolg)
            ElseIf TypeOf oIgSzolgOrIgKSzolg Is clsIgKulonSzolg Then
                oRivalIgKSz = DirectCast(oIgSzolgOrIgKSzolg, clsIgKulonSzolg)
            End If

            If vsoSzorzosDij.sSzolg = "" Then
                Throw New Exception(clsResManager.GetString(102))
            End If
            oSzorzoDijBe = SzorzosDijLekerdezes(vsoSzorzosDij)

            oSzorzoDij = oSzorzoDijBe
            Select Case oSzorzoDij.sSzorzando
                Case "ALAPDIJ"
                    If Not oRivalIgKSz Is Nothing Then
                        nSzamlalapja = oRivalIgKSz.IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtKedvezmenyNelkuliAlapdij)
                    ElseIf Not oRivalIgSzolg Is Nothing Then
                        nSzamlalapja = rdDij
                    End If
                Case "TELJESDIJ"
                    If Not oRivalIgKSz Is Nothing Then
                        nSzamlalapja = oRivalIgKSz.IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtTeljesDij)
                    ElseIf Not oRivalIgSzolg Is Nothing Then
                        nSzamlalapja = rdDij
                    End If
            End Select

            rdDij = oSzorzoDij.dSzorzo * nSzamlalapja
            If oSzorzoDij.dSzorzo = -1 Then
                Throw New Exception(clsResManager.GetString(79))
            End If

            Return True
Err_Handler:
            Err.Raise(Err.Number, Err.Source, "modDij.SzorzosDij } " & Err.Description)
        End Function

        ''' <summary>
        ''' Chooses the basic-service fee row by scanning all rows. sSzolg must match; every other
        ''' criterion matches when empty on either side or equal. Among quantity rows the largest
        ''' sMenny not above the requested one wins: rows 1, 10 and 50 with request 20 give the row
        ''' for 10. A quantity-less match after any earlier match raises resource text 101, and no
        ''' match raises 103. Unlike KSzDijLekerdezes the scan does not stop at a quantity-less row,
        ''' so a later quantity row can still replace it.
        ''' </summary>
        Private Shared Function ASzDijLekerdezes(ByVal vsoASzDijBe As ClsStr1.sclsAlapszolgDij) As ClsStr1.sclsAlapszolgDij
            Dim bTalalt As Boolean
            Dim lUtolso As Int64
            Dim oASDij As ClsStr1.sclsAlapszolgDij
            Dim oRetVal As ClsStr1.sclsAlapszolgDij
            oRetVal = Nothing
            bTalalt = False
            lUtolso = -1
            For Each oASDij In gsocolAlapSzolgDij.Values
                With oASDij
                    'A paraméterek ne üresek legyenek,
                    'akkor hibát dobjon, ha több is van a megadott paraméterhez,
                    'ha van olyan, akkor jó, akkor meg kell nézni, h van-e olyan amelyikben van mennyiség
                    ' Ha van olyan akkor jó, és mennyiséget keresni, ha nincs olyan akkor meg akkor is jó.
                    If ((vsoASzDijBe.sSzolg = .sSzolg) AndAlso ((vsoASzDijBe.sVszlt = "") Or (.sVszlt = "") Or (vsoASzDijBe.sVszlt = .sVszlt))) And _
                        (((vsoASzDijBe.sMeret = "")) Or (.sMeret = "") Or (vsoASzDijBe.sMeret = .sMeret)) And _
                        ((vsoASzDijBe.sKezbHely = "") Or (.sKezbHely = "") Or (vsoASzDijBe.sKezbHely = .sKezbHely)) And _
                        ((vsoASzDijBe.sKezbIdo = "") Or (.sKezbIdo = "") Or (vsoASzDijBe.sKezbIdo = .sKezbIdo)) And _
                        ((vsoASzDijBe.sKedv = "") Or (.sKedv = "") Or (vsoASzDijBe.sKedv = .sKedv)) And _
                        ((vsoASzDijBe.sFeldolg = "") Or (.sFeldolg = "") Or (vsoASzDijBe.sFeldolg = .sFeldolg)) And _
                        ((vsoASzDijBe.sElsobbsegi = "") Or (.sElsobbsegi = "") Or (vsoASzDijBe.sElsobbsegi = .sElsobbsegi)) And _
                        ((vsoASzDijBe.sFelvPhTip = "") Or (.sFelvPhTip = "") Or (vsoASzDijBe.sFelvPhTip = .sFelvPhTip)) And _
                        ((vsoASzDijBe.sDijTipus = "") Or (.sDijTipus = "") Or (vsoASzDijBe.sDijTipus = .sDijTipus)) Then
                        If bTalalt And .sMenny = "" Then
                            oRetVal = Nothing
                            Throw New Exception(clsResManager.GetString(101))
                        ElseIf .sMenny <> "" Then
                            ' CLng needs a numeric request quantity whenever a matching row has
                            ' one; an empty request sMenny then fails the conversion. lUtolso = -1
                            ' marks that no quantity row has been taken yet.
                            If CLng(.sMenny) <= CLng(vsoASzDijBe.sMenny) AndAlso (lUtolso = -1 Or CLng(.sMenny) > lUtolso) Then
                                lUtolso = CLng(.sMenny)
                                oRetVal = oASDij.GetCopy
                                bTalalt = True
                            End If
                        Else
                            oRetVal = oASDij.GetCopy
                            bTalalt = True
                        End If
                    End If
                End With
            Next oASDij
            If Not bTalalt Then
                Throw New Exception(clsResManager.GetString(103))
            End If
            Return oRetVal
        End Function
        ''' <summary>
        ''' Looks up the special-service fee row in the bucket for the requested sSzolg. Failures do
        ''' not leave this function: the Throws jump to Err_handler, which returns oRetVal, Nothing
        ''' for no match or an ambiguous match. Callers therefore get Nothing rather than an
        ''' exception and must handle it, which the probes in CheckFNKEnabled and CheckIdaEnabled do
        ''' through their Nothing checks.
        ''' </summary>
        Private Shared Function KSzDijLekerdezes(ByVal vsoKSzDijBe As ClsStr1.sclsKulonszolgDij) As ClsStr1.sclsKulonszolgDij
            Dim bTalalt As Boolean
            Dim lUtolso As Int64
            Dim oKSDij As ClsStr1.sclsKulonszolgDij
            Dim oRetVal As ClsStr1.sclsKulonszolgDij

            lUtolso = -1
            On Error GoTo Err_handler
            oRetVal = Nothing
            bTalalt = False

            ' An id without any fee row skips the loop and ends as no match.
            If ghashKulonszolgDij.ContainsKey(vsoKSzDijBe.sSzolg) Then
                For Each oKSDij In ghashKulonszolgDij.Item(vsoKSzDijBe.sSzolg).Values
                    With oKSDij
                        ' Empty criteria on either side act as wildcards. Rows are taken in stored
                        ' order and a row without a quantity ends the search; after a matching
                        ' quantity row it makes the choice ambiguous and raises. Among quantity
                        ' rows, the largest sMenny not above the requested quantity wins.
                        If ((vsoKSzDijBe.sSzolg = .sSzolg) AndAlso ((vsoKSzDijBe.sVszlt = "") Or (.sVszlt = "") Or (vsoKSzDijBe.sVszlt = .sVszlt))) And _
                            (((vsoKSzDijBe.sRelacio = "")) Or (.sRelacio = "") Or (vsoKSzDijBe.sRelacio = .sRelacio)) And _
                            (((vsoKSzDijBe.sBizTipus = "")) Or (.sBizTipus = "") Or (vsoKSzDijBe.sBizTipus = .sBizTipus)) And _
                            (((vsoKSzDijBe.sSzolgCsopKod = "")) Or (.sSzolgCsopKod = "") Or (vsoKSzDijBe.sSzolgCsopKod = .sSzolgCsopKod)) And _
                            (((vsoKSzDijBe.sDijTipus = "")) Or (.sDijTipus = "") Or (vsoKSzDijBe.sDijTipus = .sDijTipus)) And _
                            (((vsoKSzDijBe.sKezbHely = "")) Or (.sKezbHely = "") Or (vsoKSzDijBe.sKezbHely = .sKezbHely)) Then

                            If bTalalt And .sMenny = "" Then
                                oRetVal = Nothing
                                Throw New Exception(clsResManager.GetString(101))
                            ElseIf .sMenny <> "" Then
                                If CLng(.sMenny) <= CLng(vsoKSzDijBe.sMenny) AndAlso (lUtolso = -1 Or CLng(.sMenny) > lUtolso) Then
                                    lUtolso = CLng(.sMenny)
                                    oRetVal = oKSDij.GetCopy
                                    bTalalt = True
                                End If
                            Else
                                oRetVal = oKSDij.GetCopy
                                bTalalt = True
                                Exit For
                            End If

                        End If
                    End With
                Next oKSDij
            End If

            If Not bTalalt Then
                Throw New Exception(clsResManager.GetString(103))
            End If


' Success also falls through to this label, so the one Return serves both paths.
Err_handler:
            Return oRetVal
        End Function
        ''' <summary>
        ''' Chooses the multiplier fee row: sSzolg must match exactly, while relation, group and
        ''' type match when empty on either side or equal. More than one match raises resource text
        ''' 101 and none raises 103. There is no On Error here, so both reach the caller's handler.
        ''' </summary>
        Private Shared Function SzorzosDijLekerdezes(ByVal vsoSzorzosDijBe As ClsStr1.sclsSzorzosDij) As ClsStr1.sclsSzorzosDij

            Dim oRetVal As ClsStr1.sclsSzorzosDij
            Dim oASDij As ClsStr1.sclsSzorzosDij
            Dim bTalalt As Boolean
            oRetVal = Nothing
            bTalalt = False
            For Each oASDij In gsocolSzorzosDij.Values
                With oASDij
                    If (vsoSzorzosDijBe.sSzolg = .sSzolg) And ((vsoSzorzosDijBe.sRelacio = "") Or (.sRelacio = "") Or (vsoSzorzosDijBe.sRelacio = .sRelacio)) And _
                        (((vsoSzorzosDijBe.sSzolgCsopKod = "")) Or (.sSzolgCsopKod = "") Or (vsoSzorzosDijBe.sSzolgCsopKod = .sSzolgCsopKod)) And _
                        (((vsoSzorzosDijBe.sTipus = "")) Or (.sTipus = "") Or (vsoSzorzosDijBe.sTipus = .sTipus)) Then
                        If bTalalt Then
                            oRetVal = Nothing
                            Throw New Exception(clsResManager.GetString(101))
                        Else
                            oRetVal = oASDij.GetCopy
                            bTalalt = True
                        End If
                    End If
                End With
            Next oASDij
            If Not bTalalt Then
                Throw New Exception(clsResManager.GetString(103))
            End If
            Return oRetVal
        End Function

        ''' <summary>
        ''' Turns a gross amount into net as gross / (100 + rate) × 100, rounded to a whole number.
        ''' E.g. 1270 at rate 27 gives 1000. No key or a rate of 0 or less returns the input
        ''' unchanged; a zero or negative gross returns 0. Math.Round on a Decimal rounds midpoints
        ''' to even, so 12.5 becomes 12.
        ''' </summary>
        Private Shared Function CalculateNetValue(ByVal grossValue As Decimal, ByVal vat As sclsAFAKulcs) As Decimal
            If vat Is Nothing OrElse vat.dAFAKulcs <= 0 Then
                Return grossValue
            End If
            If grossValue > 0 Then
                Return Math.Round(grossValue / (100 + vat.dAFAKulcs) * 100)
            End If
            Return 0
        End Function
        ''' <summary>
        ''' Basic service by id, or Nothing when it is not loaded.
        ''' </summary>
        Public Shared Function AlapSzolg(ByVal sSzolgId As String) As clsAlapszolg
            If gcolAlapSzolgok.Eleme(sSzolgId) Then
                Return gcolAlapSzolgok(sSzolgId)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Chooses the stepped fee row; every criterion besides sSzolg matches when empty on either
        ''' side or equal. Exactly one row must match: a second match raises resource text 101 and
        ''' none raises 103. The handler rethrows a plain Exception carrying only the description.
        ''' </summary>
        Private Shared Function LepcsosDijLekerdezes(ByVal vsoLepcsosDijBe As ClsStr1.sclsLepcsosDij) As ClsStr1.sclsLepcsosDij
            Dim bTalalt As Boolean
            Dim oLSDij As ClsStr1.sclsLepcsosDij
            Dim oRetVal As ClsStr1.sclsLepcsosDij
            oRetVal = Nothing
            On Error GoTo Err_Handler

            bTalalt = False
            For Each oLSDij In gsocolLepcsoDij.Values
                With oLSDij
                    If ((vsoLepcsosDijBe.sSzolg = .sSzolg) AndAlso ((vsoLepcsosDijBe.sVszlt = "") Or (.sVszlt = "") Or (vsoLepcsosDijBe.sVszlt = .sVszlt))) And _
                        (((vsoLepcsosDijBe.sRelacio = "")) Or (.sRelacio = "") Or (vsoLepcsosDijBe.sRelacio = .sRelacio)) And _
                        (((vsoLepcsosDijBe.sBizTipus = "")) Or (.sBizTipus = "") Or (vsoLepcsosDijBe.sBizTipus = .sBizTipus)) And _
                        (((vsoLepcsosDijBe.sKedv = "")) Or (.sKedv = "") Or (vsoLepcsosDijBe.sKedv = .sKedv)) And _
                        (((vsoLepcsosDijBe.sSzolgCsopKod = "")) Or (.sSzolgCsopKod = "") Or (vsoLepcsosDijBe.sSzolgCsopKod = .sSzolgCsopKod)) And _
                        (((vsoLepcsosDijBe.sElsobbsegi = "")) Or (.sElsobbsegi = "") Or (vsoLepcsosDijBe.sElsobbsegi = .sElsobbsegi)) And _
                        (((vsoLepcsosDijBe.sDijTipus = "")) Or (.sDijTipus = "") Or (vsoLepcsosDijBe.sDijTipus = .sDijTipus)) And _
                        (((vsoLepcsosDijBe.sKezbHely = "")) Or (.sKezbHely = "") Or (vsoLepcsosDijBe.sKezbHely = .sKezbHely)) And _
                        (((vsoLepcsosDijBe.sKezbIdo = "")) Or (.sKezbIdo = "") Or (vsoLepcsosDijBe.sKezbIdo = .sKezbIdo)) Then
                        If bTalalt Then
                            oRetVal = Nothing
                            Throw New Exception(clsResManager.GetString(101))
                        Else
                            oRetVal = oLSDij.GetCopy
                            bTalalt = True
                        End If
                    End If
                End With
            Next oLSDij
            If Not bTalalt Then
                Throw New Exception(clsResManager.GetString(103))
            End If
            Return oRetVal
Err_Handler:

            Throw New Exception(Err.Description)
        End Function

        ''' <summary>
        ''' Service kinds are told apart by id prefix: "A_" basic service, "K_" special service,
        ''' "V_" variant.
        ''' </summary>
        Public Shared Function gIsAlapszolg(ByVal sSzolgId As String) As Boolean
            gIsAlapszolg = Left$(sSzolgId, 2) = "A_"
        End Function

        Public Shared Function gIsKulonszolg(ByVal sSzolgId As String) As Boolean
            gIsKulonszolg = Left$(sSzolgId, 2) = "K_"
        End Function
        Public Shared Function gIsSzolgValtozat(ByVal sSzolgId As String) As Boolean
            gIsSzolgValtozat = Left$(sSzolgId, 2) = "V_"
        End Function
        ''' <summary>
        ''' Relation "B" counts as domestic and "K" as foreign; any other value is neither.
        ''' </summary>
        Public Shared Function gIsBelfoldi(ByVal sRelacio As String) As Boolean
            gIsBelfoldi = sRelacio = "B"
        End Function
        Public Shared Function gIsKulfoldi(ByVal sRelacio As String) As Boolean
            gIsKulfoldi = sRelacio = "K"
        End Function
        ''' <summary>
        ''' True when sSzolgId starts with the group code; an empty code matches every id because
        ''' InStr returns 1.
        ''' </summary>
        Public Shared Function gInCsoport(ByVal sSzolgCsopKod As String, ByVal sSzolgId As String) As Boolean
            gInCsoport = InStr(1, sSzolgId, sSzolgCsopKod) = 1
        End Function
        ''' <summary>
        ''' A prefix test, so "A_1" also covers ids such as A_121_CSG or A_175_UZL.
        ''' </summary>
        Public Shared Function gIsKuldemenySzolg(ByVal sSzolgId As String) As Boolean
            gIsKuldemenySzolg = gInCsoport("A_1", sSzolgId) Or gInCsoport("A_8", sSzolgId)
        End Function

        ''' <summary>
        ''' Returns a service parameter value, or an empty string when absent. The key
        ''' "#id#group#name" only hits where a stored "#" + GetKey has exactly that form.
        ''' </summary>
        Public Shared Function GetSzolgParam(ByRef sSzolgId As String, ByRef sSzolgCsop As String, ByRef sParNev As String) As String
            GetSzolgParam = ""
            If gsocolSzolgParam.Contains("#" & sSzolgId & "#" & sSzolgCsop & "#" & sParNev) Then

                GetSzolgParam = DirectCast(gsocolSzolgParam("#" & sSzolgId & "#" & sSzolgCsop & "#" & sParNev), sclsSzolgParam).sParErtek
            End If
        End Function
        ''' <summary>
        ''' Finds the first variant, in collection order, whose basic service has sSzolgId and whose
        ''' default special service has sKSzolgId. A variant without a default special service
        ''' matches only an empty sKSzolgId, and variants without a basic service are skipped.
        ''' Returns Nothing when none fits.
        ''' </summary>
        Public Shared Function GetSzolgValtozat(ByVal sSzolgId As String, ByVal sKSzolgId As String) As clsSzolgValtozat
            Dim RetVal As clsSzolgValtozat = Nothing
            Dim i_Ref_Str_Szolgvaltozat As clsSzolgValtozat
            On Error GoTo Err_Handler
            For Each i_Ref_Str_Szolgvaltozat In gcolSzolgValtozatok.Values()
                If Not i_Ref_Str_Szolgvaltozat.AlapSzolg Is Nothing Then
                    If i_Ref_Str_Szolgvaltozat.AlapSzolg.sSzolgId = sSzolgId Then

                        If Not i_Ref_Str_Szolgvaltozat.AlapErtKSz Is Nothing Then
                            If i_Ref_Str_Szolgvaltozat.AlapErtKSz.sKSzolgId = sKSzolgId Then
                                RetVal = i_Ref_Str_Szolgvaltozat
                                Exit For
                            Else
                                ' Moves straight on to the next variant.
                                GoTo Kovetkezo
                            End If

                        Else
                            If sKSzolgId = "" Then
                                RetVal = i_Ref_Str_Szolgvaltozat
                                Exit For
                            End If
                        End If

                    End If
                End If
Kovetkezo:
            Next i_Ref_Str_Szolgvaltozat

            Return RetVal
Err_Handler:
            Err.Raise(Err.Number, Err.Source, "clsPBFGlobal.GetSzolgValtozat }" & Err.Description)
            Return Nothing
        End Function

        ''' <summary>
        ''' Thin wrapper over gKulonSzolg with the same arguments.
        ''' </summary>
        Public Shared Function KulonSzolg(ByVal sKSzolgId As String, Optional ByVal sSzolgId As String = "") As clsKulonszolg
            Dim oKulonszolgRet As clsKulonszolg = gKulonSzolg(sKSzolgId, sSzolgId)
            Return oKulonszolgRet
        End Function
        ''' <summary>
        ''' Finds the special service with id sKulonSzolgId whose group code is a prefix of sSzolg,
        ''' searching only that id's bucket. E.g. sSzolg "A_175_UZL" matches an entry with group
        ''' "A_175". sHiba is reset on entry and receives resource text 107, formatted with service
        ''' and id, when nothing fits; the result is then Nothing.
        ''' </summary>
        Public Shared Function GetKulonSzolg(ByVal sSzolg As String, ByVal sKulonSzolgId As String, ByRef sHiba As String) As clsKulonszolg

            Dim oKulonSzolg As clsKulonszolg
            Dim RetVal As clsKulonszolg = Nothing
            On Error GoTo Err_Handler
            sHiba = ""
            If ghashKulonszolgok.ContainsKey(sKulonSzolgId) Then
                For Each oKulonSzolg In ghashKulonszolgok.Item(sKulonSzolgId).Values()
                    If StrComp(oKulonSzolg.sKSzolgId, sKulonSzolgId) = 0 Then
                        If InStr(1, sSzolg, oKulonSzolg.sSzolgCsopKod) = 1 Then
                            Return oKulonSzolg
                        End If
                    End If
                Next oKulonSzolg
            End If
            sHiba = sHiba & vbCrLf & String.Format(clsResManager.GetString(107), sSzolg, sKulonSzolgId)
            Return RetVal
Err_Handler:
            Err.Raise(Err.Number, Err.Source, "clsPBFGlobal.GetKulonSzolg }" & Err.Description)
            Return Nothing
        End Function

        ''' <summary>
        ''' Without sSzolgId the collection indexer is used with the bare id, and any failure is
        ''' swallowed by On Error Resume Next, leaving Nothing. With sSzolgId the first entry with
        ''' that id whose group code occurs anywhere in sSzolgId is returned; this test is
        ''' containment, whereas GetKulonSzolg requires a prefix.
        ''' </summary>
        Public Shared Function gKulonSzolg(ByVal sKSzolgId As String, Optional ByVal sSzolgId As String = "") As clsKulonszolg
            Dim oKulonSzolg As clsKulonszolg
            Dim RetVal As clsKulonszolg = Nothing
            If sSzolgId = "" Then
                On Error Resume Next
                RetVal = gcolKulonszolgok.Item(sKSzolgId)
            Else
                For Each oKulonSzolg In gcolKulonszolgok.Values()
                    If StrComp(oKulonSzolg.sKSzolgId, sKSzolgId) = 0 And InStr(1, sSzolgId, oKulonSzolg.sSzolgCsopKod) > 0 Then
                        RetVal = oKulonSzolg
                        Exit For
                    End If
                Next oKulonSzolg
            End If
            Return RetVal
        End Function

        ''' <summary>
        ''' Rounds half up: a fraction of 0.5 or more goes to the next whole number. E.g. 12.5 gives
        ''' 13 and 12.49 gives 12. Int floors, so -2.5 gives -3 + 1 = -2.
        ''' </summary>
        Public Shared Function VegosszegKerekit(ByVal dValue As Decimal) As Decimal
            VegosszegKerekit = IIf((dValue - Int(dValue)) >= 0.5, Int(dValue) + 1, Int(dValue))
        End Function

        ''' <summary>
        ''' Checks an area code and a subscriber number and returns an error text, or an empty
        ''' string when both are valid. "+36" is removed from the area code, each remaining
        ''' character of both parts must be numeric, the area code must not start with 0, the
        ''' subscriber number must not be empty, and the area code must be found through Retrieve
        ''' with an lHossz equal to the subscriber number's length. The first failing rule decides
        ''' the message.
        ''' </summary>
        Public Shared Function TelefonszamEllenorzes(ByRef vsKorzetSzam As String, ByRef sElofizetoiSzam As String) As String
            Dim sSzamSav As String
            Dim sSzamJegy As String
            Dim i As Int16
            Dim irD As ClsStr1.sclsKorzetSzam

            sSzamSav = vsKorzetSzam.Replace("+36", "")
            TelefonszamEllenorzes = ""
            For i = 1 To Len(sSzamSav)
                sSzamJegy = Mid$(sSzamSav, i, 1)
                If Not IsNumeric(sSzamJegy) Then
                    TelefonszamEllenorzes = clsResManager.GetString(108) ' "A kötelező mezők kitöltése során hiba lépett fel! Ellenőrizze a Telefonszám mező tartalmát!"
                    Exit Function
                End If
            Next i
            For i = 1 To Len(sElofizetoiSzam)
                sSzamJegy = Mid$(sElofizetoiSzam, i, 1)
                If Not IsNumeric(sSzamJegy) Then
                    TelefonszamEllenorzes = clsResManager.GetString(111)  'Error 111
                    Exit Function
                End If
            Next i

            ' An area code that is empty after removing "+36" reaches CDec as an empty string,
            ' which raises instead of returning a message.
            If CDec(Left$(sSzamSav, 1)) = 0 Then
                TelefonszamEllenorzes = clsResManager.GetString(109) ' Error 109
            ElseIf sElofizetoiSzam.Length = 0 Then
                TelefonszamEllenorzes = clsResManager.GetString(112) ' Error 112
            Else
                irD = New ClsStr1.sclsKorzetSzam
                irD.sKorzet = sSzamSav
                ' A found area code with a different lHossz reports resource text 113 formatted
                ' with the expected length.
                If irD.Retrieve(True) Then
                    If irD.lHossz <> sElofizetoiSzam.Length Then
                        TelefonszamEllenorzes = String.Format(clsResManager.GetString(113), irD.lHossz) ' error113
                    End If
                Else
                    TelefonszamEllenorzes = clsResManager.GetString(110) 'Error 110
                End If
                irD = Nothing
            End If


        End Function
        ''' <summary>
        ''' Area-code-only variant: the same "+36" removal, digit, leading-zero and lookup checks,
        ''' without any subscriber-number rules.
        ''' </summary>
        Public Shared Function TelefonszamEllenorzes(ByRef vsKorzetSzam As String) As String
            Dim sSzamSav As String
            Dim sSzamJegy As String
            Dim i As Int16
            Dim irD As ClsStr1.sclsKorzetSzam

            sSzamSav = vsKorzetSzam.Replace("+36", "")
            TelefonszamEllenorzes = ""
            For i = 1 To Len(sSzamSav)
                sSzamJegy = Mid$(sSzamSav, i, 1)
                If Not IsNumeric(sSzamJegy) Then
                    TelefonszamEllenorzes = clsResManager.GetString(108) ' "A kötelező mezők kitöltése során hiba lépett fel! Ellenőrizze a Telefonszám mező tartalmát!"
                    Exit Function
                End If
            Next i
            If CDec(Left$(sSzamSav, 1)) = 0 Then
                TelefonszamEllenorzes = clsResManager.GetString(109) ' Error 109
            Else
                irD = New ClsStr1.sclsKorzetSzam
                irD.sKorzet = sSzamSav
                If Not irD.Retrieve(True) Then
                    TelefonszamEllenorzes = clsResManager.GetString(110) 'Error 110
                End If
                irD = Nothing
            End If
        End Function


        Public Shared Function EMailCimEllenorzes(ByRef sEmailCim As String) As Boolean
            Dim rex As New System.Text.RegularExpressions.Regex( _
                "^([a-z0-9]+)([._-]([a-z0-9]+))*[@]([a-z0-9]+)([._-]([a-z0-9]+))*[.]([a-z0-9]){2}([a-z0-9])?([a-z0-9])?$", _
                System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            Dim match As System.Text.RegularExpressions.Match = rex.Match(sEmailCim)

            Return match.Success

        End Function

        'Function Visszaadja az új összefűzött megjegyzést
        'Mind a Linkeléskor, Bővítéskor a megjegyzések, illetve az ráadó RagszámAdás is használja
        Public Shared Function LinkMegjegyzes(ByVal vsOld As String, ByVal vsNew As String) As String
            ' An empty old note returns the new one as is; otherwise "; " joins them, even when
            ' the new note is empty.
            If vsOld = "" Then
                LinkMegjegyzes = vsNew
            Else
                LinkMegjegyzes = vsOld & "; " & vsNew
            End If

        End Function

        ''' <summary>
        ''' Cached set holding only K_EFF, built on the first call with "," as separator; every
        ''' caller gets the same object.
        ''' </summary>
        Public Shared Function getKedvezmenyesKulonSzolgaltatasok() As clsHalmaz
            If oKedvezmenyesKulonSzolgaltatasok Is Nothing Then
                oKedvezmenyesKulonSzolgaltatasok = New clsHalmaz()
                oKedvezmenyesKulonSzolgaltatasok.ELVALASZTO = ","
                oKedvezmenyesKulonSzolgaltatasok.HozzaAdStr("K_EFF")
            End If
            Return oKedvezmenyesKulonSzolgaltatasok
        End Function
        ''' <summary>
        ''' For K_EFF returns the cached set of basic services listed in the constructor string; any
        ''' other id gets a new empty set on each call.
        ''' </summary>
        Public Shared Function getKedvezmenyesSzolgaltatasokKSZHez(ByVal sKSZ As String) As clsHalmaz
            Select Case sKSZ
                Case "K_EFF"
                    If oKedvezmenyesSzolgaltatasokEFF Is Nothing Then
                        oKedvezmenyesSzolgaltatasokEFF = New clsHalmaz("A_111_LEV,A_111_LLP,A_112_NYT,A_114_CRK,A_15_HIV")
                    End If
                    Return oKedvezmenyesSzolgaltatasokEFF
            End Select
            Return New clsHalmaz
        End Function


        ''' <summary>
        ''' Creates the requested-service object for a basic service or variant id. A variant is
        ''' resolved to its basic service id, only the ids in the Select get an object, and that
        ''' object is initialised with the id as passed in, so a variant id reaches Initialize
        ''' unchanged. Any other id, or an exception before the object exists, returns Nothing; an
        ''' exception from Initialize still returns the created object.
        ''' </summary>
        Public Shared Function gUjKuldemeny(ByVal sSzolgId As String) As clsIgenybevettSzolg
            Dim oIgSzolg As clsIgenybevettSzolg = Nothing

            Try
                Dim sAlapSzolgId As String = ""
                If gIsAlapszolg(sSzolgId) Then
                    sAlapSzolgId = sSzolgId
                ElseIf gIsSzolgValtozat(sSzolgId) Then
                    ' A variant without a basic service fails here on the Nothing reference, and
                    ' the Catch turns that into a Nothing result.
                    sAlapSzolgId = gcolSzolgValtozatok(sSzolgId).AlapSzolg.sSzolgId
                Else
                    Throw New Exception(clsResManager.GetString(114)) 'Hiba a szolgáltatás típusának meghatározása közben!
                End If
                Select Case sAlapSzolgId
                    Case "A_175_UZL" : oIgSzolg = New clsUzletiCsomag
                    Case "A_176_NET", "A_176_NKP" : oIgSzolg = New clsDALVORIXNetCsomag
                    Case "A_123_EUP" : oIgSzolg = New clsEuropaPluszCsomag
                    Case "A_122_ECS" : oIgSzolg = New clsNemzElsobbsegiCsomag
                    Case "A_121_CSG" : oIgSzolg = New clsCsomag
                    Case "A_13_EMS" : oIgSzolg = New clsEMS
                    Case "A_125_HAR", "A_125_HAI" : oIgSzolg = New clsMPLEUStandard
                End Select
                If Not oIgSzolg Is Nothing Then
                    oIgSzolg.Initialize(sSzolgId)
                End If
            Catch ex As Exception
            End Try

            Return oIgSzolg
        End Function

        ''' <summary>
        ''' Collects the entries of one list type from gsocolBOFelsorolasok, keyed "#" + GetKey like
        ''' the source collection.
        ''' </summary>
        Public Shared Function ValasztoListaElemek(ByRef ListaTipus As String) As POB.colBase
            Dim oBOValList As New POB.colBase
            Dim oBOFelsorolasok As sclsBOFelsorolasok
            For Each oBOFelsorolasok In gsocolBOFelsorolasok.Values
                If oBOFelsorolasok.sLista = ListaTipus Then oBOValList.Add(oBOFelsorolasok, "#" & oBOFelsorolasok.GetKey)
            Next
            Return oBOValList
        End Function


        ''' <summary>
        ''' Builds nine selectable dates after the posting date, skipping only Saturdays and
        ''' Sundays. The first weekday after posting is found first, and the list starts on the
        ''' weekday after it. E.g. posting on a Friday: the first weekday is Monday, and the list
        ''' runs from Tuesday to the Friday two weeks after posting. Dates are formatted
        ''' "yyyy.MM.dd"; a non-empty current value not in the list is appended, so an earlier
        ''' choice stays selectable.
        ''' </summary>
        Public Shared Function FNKLista(ByVal dFeladas As Date, ByVal sCurrentValue As String) As List(Of String)
            Dim datumList As New List(Of String)
            On Error GoTo Err_Handler
            Dim i As Long = 1
            Dim j As Integer = 0
            Dim datum As Date = dFeladas.Date.AddDays(1)
            While datum.DayOfWeek = DayOfWeek.Saturday OrElse datum.DayOfWeek = DayOfWeek.Sunday
                datum = datum.Date.AddDays(1)
            End While

            Do While j < 9
                Dim datum2 = datum.Date.AddDays(i)
                Select Case datum2.DayOfWeek
                    Case DayOfWeek.Saturday, DayOfWeek.Sunday
                    Case Else
                        datumList.Add(datum2.ToString("yyyy.MM.dd"))
                        j += 1
                End Select
                i += 1
            Loop
            If sCurrentValue <> "" AndAlso Not datumList.Contains(sCurrentValue) Then
                datumList.Add(sCurrentValue)
            End If
            Return datumList
Err_Handler:
            Err.Raise(Err.Number, Err.Source, "FNKLista } " & Err.Description)
        End Function

        ''' <summary>
        ''' Returns the time-window intervals offered for a postcode. The list is empty when no
        ''' K_IDA special service exists for group A_175, when CheckIdaEnabled finds no usable fee
        ''' row, or when the postcode is empty. szolgId only receives GetKulonSzolg's message text.
        ''' </summary>
        Public Shared Function IDALista(ByVal sIrsz As String) As List(Of String)
            Dim idalist As New List(Of String)
            On Error GoTo Err_Handler
            Dim szolgId As String = ""
            If clsPBFGlobal.GetKulonSzolg("A_175", "K_IDA", szolgId) Is Nothing Then
                Return idalist
            End If

            If CheckIdaEnabled() AndAlso Not String.IsNullOrEmpty(sIrsz) Then
                Dim oIrszam As New sclsIranyitoszam
                oIrszam.sIrsz = sIrsz
                oIrszam.Retrieve(True)
                ' The postcode row is retrieved first, clsKSzIda.ValaszthatoIdoablakok chooses the
                ' windows from it, and each window's sIntervallum is listed.
                For Each oIdaablak In clsKSzIda.ValaszthatoIdoablakok(oIrszam)
                    idalist.Add(oIdaablak.sIntervallum)
                Next
            End If
            Return idalist
Err_Handler:
            Err.Raise(Err.Number, Err.Source, "IDALista } " & Err.Description)
        End Function


        ''' <summary>
        ''' Maps each waste entry's EWC code to its short name; Dictionary.Add raises on a repeated
        ''' code.
        ''' </summary>
        Public Shared Function HULLista() As Dictionary(Of String, String)
            Dim hulladekList As New Dictionary(Of String, String)
            For Each oSzoHulladek As ClsStr1.sclsHulladek In gsocolHulladek.Values
                hulladekList.Add(oSzoHulladek.sEWCKod, oSzoHulladek.sRovidNev)
            Next
            Return hulladekList
        End Function

        ''' <summary>
        ''' Country row by id through the "#" key, or Nothing when absent.
        ''' </summary>
        Public Shared Function getOrszag(ByVal sOrszId As String) As ClsStr1.sclsOrszag
            Dim nrRet As ClsStr1.sclsOrszag = Nothing
            If gsocolOrszag.Contains("#" & sOrszId) Then
                nrRet = gsocolOrszag.Item("#" & sOrszId)
            End If
            Return nrRet
        End Function

        ''' <summary>
        ''' Ha a K_FNK elérhető, akkor True-t, egyébként False-t ad vissza
        ''' </summary>
        Public Shared Function CheckFNKEnabled() As Boolean
            ' Probes K_FNK for group A_175 and relation "B", first with fee type DARAB, then
            ' CIMVEZ. The second result replaces the first, so only the CIMVEZ lookup decides.
            ' sMegallFuggo is compared as a whole with "2" and "9" here, not position by position
            ' as in KulonszolgDij.
            Dim oTestKSzDij As New sclsKulonszolgDij()
            oTestKSzDij.sSzolg = "K_FNK"
            oTestKSzDij.sSzolgCsopKod = "A_175"
            oTestKSzDij.sRelacio = "B"
            oTestKSzDij.sDijTipus = "DARAB"
            Dim oFNKSzDij As sclsKulonszolgDij
            Try
                oFNKSzDij = KSzDijLekerdezes(oTestKSzDij)
                Try
                    oTestKSzDij.sDijTipus = "CIMVEZ"
                    oFNKSzDij = KSzDijLekerdezes(oTestKSzDij)
                Catch ex As Exception
                    oFNKSzDij = Nothing
                End Try
            Catch ex As Exception
                oFNKSzDij = Nothing
            End Try
            If Not oFNKSzDij Is Nothing AndAlso (oFNKSzDij.sMegallFuggo <> "2" And oFNKSzDij.sMegallFuggo <> "9") Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' K_IDA elvileg elérhető-e (a csoportkód alapján legalább az egyik, akár előre fizetett díjszabásban),
        ''' akkor igazzal tér vissza
        ''' </summary>
        Private Shared Function CheckIdaEnabled() As Boolean
            ' Same probe for K_IDA, but no fee type is set on the request, so if it is empty it
            ' matches rows of any fee type in KSzDijLekerdezes.
            Dim oTestKSzDij As New sclsKulonszolgDij()
            oTestKSzDij.sSzolg = "K_IDA"
            oTestKSzDij.sSzolgCsopKod = "A_175"
            oTestKSzDij.sRelacio = "B"

            Dim oIDASzDij As sclsKulonszolgDij
            Try
                oIDASzDij = KSzDijLekerdezes(oTestKSzDij)
            Catch ex As Exception
                oIDASzDij = Nothing
            End Try
            If Not oIDASzDij Is Nothing AndAlso (oIDASzDij.sMegallFuggo <> "2" And oIDASzDij.sMegallFuggo <> "9") Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Ragszámból eljárás
        ''' </summary>
        Public Shared Function GetCdvFromRagszam(strRagszam As String) As Int32
            Dim i_Ref_Int_Result As Int32
            Dim i_Ref_Int_Index As Int32

            ' Weighted digit sum: odd positions, counted from 1, weigh three and even ones one;
            ' the result is the sum mod 10 itself, not its complement. E.g. "123": 1×3 + 2 + 3×3 =
            ' 14 gives 4. A non-digit character makes CInt raise.
            For i_Ref_Int_Index = 1 To Len(strRagszam)
                If i_Ref_Int_Index Mod 2 = 0 Then
                    i_Ref_Int_Result = i_Ref_Int_Result + CInt(Mid(strRagszam, i_Ref_Int_Index, 1))
                Else : i_Ref_Int_Result = i_Ref_Int_Result + CInt(Mid(strRagszam, i_Ref_Int_Index, 1)) * 3
                End If
            Next
            GetCdvFromRagszam = CInt(CStr(i_Ref_Int_Result Mod 10))
        End Function

        ''' <summary>
        ''' Nemzetközi ragszámból eljárás
        ''' </summary>
        Public Shared Function GetCdvFromNemzetkoziRagszam(strRagszam As String) As String
            Dim i_Ref_Sht_Osszeg As Int16
            ' Weights 8,6,4,2,3,5,9,7 apply to the first eight digits; only those are read, and
            ' the string needs at least eight digits. The remainder mod 11 maps 0 to 5, 1 to 0 and
            ' any other r to 11 − r. E.g. "47312482": 32+42+12+2+6+20+72+14 = 200, 200 mod 11 = 2,
            ' check digit 9.
            i_Ref_Sht_Osszeg = CShort(Mid(strRagszam, 1, 1)) * 8
            i_Ref_Sht_Osszeg = CShort(Mid(strRagszam, 2, 1)) * 6 + i_Ref_Sht_Osszeg
            i_Ref_Sht_Osszeg = CShort(Mid(strRagszam, 3, 1)) * 4 + i_Ref_Sht_Osszeg
            i_Ref_Sht_Osszeg = CShort(Mid(strRagszam, 4, 1)) * 2 + i_Ref_Sht_Osszeg
            i_Ref_Sht_Osszeg = CShort(Mid(strRagszam, 5, 1)) * 3 + i_Ref_Sht_Osszeg
            i_Ref_Sht_Osszeg = CShort(Mid(strRagszam, 6, 1)) * 5 + i_Ref_Sht_Osszeg
            i_Ref_Sht_Osszeg = CShort(Mid(strRagszam, 7, 1)) * 9 + i_Ref_Sht_Osszeg
            i_Ref_Sht_Osszeg = CShort(Mid(strRagszam, 8, 1)) * 7 + i_Ref_Sht_Osszeg
            i_Ref_Sht_Osszeg = i_Ref_Sht_Osszeg Mod 11
            If i_Ref_Sht_Osszeg = 0 Then
                i_Ref_Sht_Osszeg = 5
            ElseIf i_Ref_Sht_Osszeg = 1 Then
                i_Ref_Sht_Osszeg = 0
            Else
                i_Ref_Sht_Osszeg = CShort(11 - CInt((i_Ref_Sht_Osszeg)))
            End If
            GetCdvFromNemzetkoziRagszam = CStr(CInt(i_Ref_Sht_Osszeg))
        End Function

        ''' <summary>
        ''' Check digit for a 19-character code: characters at zero-based positions 5 to 18 are
        ''' weighted 1,2,4,…,128 and back down 64,…,2, summed and taken mod 11, with 10 written as
        ''' 0. Positions 0 to 4 are not read. Null, empty or any other length gives an empty string.
        ''' E.g. if position 12 holds "1" and every other weighted position holds "0", the sum is
        ''' 128 and the result is "7".
        ''' </summary>
        Public Shared Function GetCdvForTalvotor(s As String) As String
            Dim ret As String

            Dim iSum As Long = 0
            Dim CDV As Long = 0

            If String.IsNullOrEmpty(s) Then
                ret = ""
            ElseIf (s.Length <> 19) Then
                ret = ""
            Else
                For I As Integer = 5 To 18
                    Select Case I
                        Case 5 : iSum += getCharValue(s(I)) * 1
                        Case 6 : iSum += getCharValue(s(I)) * 2
                        Case 7 : iSum += getCharValue(s(I)) * 4
                        Case 8 : iSum += getCharValue(s(I)) * 8
                        Case 9 : iSum += getCharValue(s(I)) * 16
                        Case 10 : iSum += getCharValue(s(I)) * 32
                        Case 11 : iSum += getCharValue(s(I)) * 64
                        Case 12 : iSum += getCharValue(s(I)) * 128
                        Case 13 : iSum += getCharValue(s(I)) * 64
                        Case 14 : iSum += getCharValue(s(I)) * 32
                        Case 15 : iSum += getCharValue(s(I)) * 16
                        Case 16 : iSum += getCharValue(s(I)) * 8
                        Case 17 : iSum += getCharValue(s(I)) * 4
                        Case 18 : iSum += getCharValue(s(I)) * 2
                    End Select
                Next I
                CDV = iSum Mod 11

                If (CDV = 10) Then CDV = 0

                ret = CDV.ToString()
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Maps a code character to its value: digits give their own value through their character
        ''' code minus 48, letters are looked up case-insensitively in the fixed table, and any
        ''' other character raises.
        ''' </summary>
        Private Shared Function getCharValue(c As Char) As Integer
            Dim nValue As Integer = 0

            Select Case Char.ToUpper(c)
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    nValue = 0S + CInt(Convert.ToInt32(c)) - 48S
                Case "A"
                    nValue = 10
                Case "B"
                    nValue = 12
                Case "C"
                    nValue = 13
                Case "D"
                    nValue = 14
                Case "E"
                    nValue = 15
                Case "F"
                    nValue = 16
                Case "G"
                    nValue = 17
                Case "H"
                    nValue = 18
                Case "I"
                    nValue = 19
                Case "J"
                    nValue = 20
                Case "K"
                    nValue = 21
                Case "L"
                    nValue = 23
                Case "M"
                    nValue = 24
                Case "N"
                    nValue = 25
                Case "O"
                    nValue = 26
                Case "P"
                    nValue = 27
                Case "Q"
                    nValue = 28
                Case "R"
                    nValue = 29
                Case "S"
                    nValue = 30
                Case "T"
                    nValue = 31
                Case "U"
                    nValue = 32
                Case "V"
                    nValue = 34
                Case "W"
                    nValue = 35
                Case "X"
                    nValue = 36
                Case "Y"
                    nValue = 37
                Case "Z"
                    nValue = 38
                Case Else
                    Throw New Exception("CDV_Mod11_Talvotor nem kezelt karakter: " & c)
            End Select

            Return nValue
        End Function

        ''' <summary>
        ''' Returns the shared list itself, so changes by the caller show up for every other user;
        ''' it is Nothing before the first Initialize.
        ''' </summary>
        Public Shared Function ListOfKszDijNelkul() As List(Of String)
            Return mListOfKszDijNelkul
        End Function
    End Class


End Namespace
