' Builds an international consignment from a user's inputs by trying six fixed service variants at
' once and keeping the cheapest one that is still valid. SetKuldemenyTipus first narrows the
' candidates to those matching the chosen type. SetKuldemenyAdatok then pushes the entity's data
' into every candidate and writes the winner's fees back to the entity. Lezar finally commits that
' winner to the register, replacing the item being edited if there is one. The candidate list, the
' item being edited and the inverse flag are shared state that the constructors set before any of
' these calls.
Imports Cimiratkitolto.Model
Imports ClsStr1

Namespace DralaTo
Public Class clsNemzetkoziVarazslo

    Private moJegyzek As clsNemzetkoziJegyzek
    ''' <summary>
    ''' Set only by the constructor that takes an existing entity; when it is not Nothing,
    ''' SetKuldemenyAdatok and Lezar treat the work as an edit of this register item.
    ''' </summary>
    Private moBaseToModify As clsNemzetkoziBase
    ''' <summary>
    ''' Error text kept between calls to SetKuldemenyAdatok, so a later call that starts with no
    ''' valid candidate can still return the last meaningful error.
    ''' </summary>
    Private msSaveErrorString As String = ""
''' <summary>
''' The six candidates created in Initialize; their eState values decide which one can be chosen.
''' </summary>
Private moKuldemenyek As List(Of clsNemzetkoziVarazsoltKuldemeny)

    ''' <summary>
    ''' Assigned by the caller and copied onto the new item in Lezar, replacing whatever customs
    ''' data the item had.
    ''' </summary>
    Public ModositottVamadatok As List(Of clsNemzetkoziVamadat)
    Public ModositottDokumentumok As List(Of clsNemzetkoziDokumentum)

    ''' <summary>
    ''' True in the inverse mode; it switches which base service
    ''' OrszaghozErtelmezettAlapszolgaltatasok offers and lets Megsem clear inverse links.
    ''' </summary>
    Private mbInverz As Boolean = False

    ''' <summary>
    ''' Merges the countries offered by all six candidates, whatever their state, and returns them
    ''' sorted by name.
    ''' </summary>
    Public Function ErtelmezettOrszagok() As List(Of sclsOrszag)
        ErtelmezettOrszagok = New List(Of sclsOrszag)
        Dim xoOrszagDictionary As New Dictionary(Of String, sclsOrszag)
        For Each oKuldemeny In moKuldemenyek
            For Each oOrszag In oKuldemeny.oKuldemeny.ErtelmezettOrszagok
                ' Deduplicates by country id, so the first candidate in list order that lists a
                ' country supplies its object.
                If Not xoOrszagDictionary.ContainsKey(oOrszag.sOrszId) Then
                    xoOrszagDictionary.Add(oOrszag.sOrszId, oOrszag)
                End If
            Next
        Next

        Dim xlResult = xoOrszagDictionary.Values.ToList
        xlResult.Sort(Function(x, y) x.sNev.CompareTo(y.sNev))
        ErtelmezettOrszagok = xlResult

    End Function

    ''' <summary>
    ''' Lists the base services available for one country. Candidate state is ignored; only the
    ''' country, the service id and the mode count.
    ''' </summary>
    Public Function OrszaghozErtelmezettAlapszolgaltatasok(sOrszId As String) As List(Of clsAlapszolgValaszto)

        Dim xlAlapszolgaltatas As New List(Of clsAlapszolgValaszto)

        For Each oKuldemeny In moKuldemenyek

            ' Outside inverse mode, any service other than A_125_HAI qualifies. In inverse mode
            ' only A_125_HAI does, so the two flags never both hold.
            Dim bKuldemenyOrszagban As Boolean =
                oKuldemeny.oKuldemeny.ErtelmezettOrszagok.Any(Function(oOrszag) oOrszag.sOrszId = sOrszId) _
                And oKuldemeny.oKuldemeny.AlapSzolg.sSzolgId <> "A_125_HAI" _
                And Not mbInverz

            Dim bKuldemenyHajor As Boolean = _
                oKuldemeny.oKuldemeny.ErtelmezettOrszagok.Any(Function(oOrszag) oOrszag.sOrszId = sOrszId) _
                And oKuldemeny.oKuldemeny.AlapSzolg.sSzolgId = "A_125_HAI" _
                And mbInverz

            If bKuldemenyOrszagban Or bKuldemenyHajor Then
                ' One selector per service id; when two candidates share a service, the first one
                ' in list order supplies the consignment type.
                If Not xlAlapszolgaltatas.Any(Function(oAlapszolgValaszto) oAlapszolgValaszto.sSzolgId = oKuldemeny.oKuldemeny.AlapSzolg.sSzolgId) Then
                    Dim xoUjValaszto As New clsAlapszolgValaszto
                    xoUjValaszto.sSzolgId = oKuldemeny.oKuldemeny.AlapSzolg.sSzolgId
                    xoUjValaszto.sNev = oKuldemeny.oKuldemeny.AlapSzolg.sNev
                    xoUjValaszto.kuldTipus = oKuldemeny.eKuldemenyTipus
                    xlAlapszolgaltatas.Add(xoUjValaszto)
                End If
            End If
        Next

        Return xlAlapszolgaltatas

    End Function

    ''' <summary>
    ''' Replaces the candidate list with six fresh candidates, which drops any earlier state,
    ''' enabling or inverse link.
    ''' </summary>
    Private Sub Initialize(xoJegyzek As clsNemzetkoziJegyzek)
        moJegyzek = xoJegyzek

        moKuldemenyek = New List(Of clsNemzetkoziVarazsoltKuldemeny)
        moKuldemenyek.Add(New clsNemzetkoziVarazsoltKuldemeny("V_CSE_1", "PUT"))
        moKuldemenyek.Add(New clsNemzetkoziVarazsoltKuldemeny("V_EMS_1", "PUT"))
        moKuldemenyek.Add(New clsNemzetkoziVarazsoltKuldemeny("V_EUP_2", "PUT"))
        moKuldemenyek.Add(New clsNemzetkoziVarazsoltKuldemeny("V_CSG_1", "PUT"))
        moKuldemenyek.Add(New clsNemzetkoziVarazsoltKuldemeny("V_HAR_1", "PUT"))
        moKuldemenyek.Add(New clsNemzetkoziVarazsoltKuldemeny("V_HAI_1", "PUT"))
    End Sub

    Public Sub New(xoJegyzek As clsNemzetkoziJegyzek)

        Initialize(xoJegyzek)

    End Sub

    ''' <summary>
    ''' Opens the wizard to edit an existing entity: it looks up the register item and preselects
    ''' the type from the entity's base service.
    ''' </summary>
    Public Sub New(xoJegyzek As clsNemzetkoziJegyzek, xoKuldE As NemzetkoziKuldemenyEntity)

        moBaseToModify = xoJegyzek.getKuldemeny(xoKuldE)


        Initialize(xoJegyzek)

        Dim eKuldPreselect As clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus
        ' An unlisted base service leaves eKuldPreselect at the enum's default value, and that
        ' value is still passed to SetKuldemenyTipus.
        Select Case xoKuldE.Alapszolgaltatas
            Case "A_123_EUP" : eKuldPreselect = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.EuropaPlusz
            Case "A_13_EMS" : eKuldPreselect = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.EMS
            Case "A_121_CSG" : eKuldPreselect = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.PostaCsomag
            Case "A_122_ECS" : eKuldPreselect = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.ElsobbsegiPostaCsomag
            Case "A_125_HAR" : eKuldPreselect = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.Talvotor
            ' This is the only case that switches on inverse mode for an edit.
            Case "A_125_HAI" : eKuldPreselect = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.InverzTalvotor : mbInverz = True
        End Select

        SetKuldemenyTipus(eKuldPreselect)

    End Sub

    ''' <summary>
    ''' Starts a new inverse consignment tied to an existing non-inverse item found by its tracking
    ''' number; it throws if the item is not found or is already an inverse parent.
    ''' </summary>
    Public Sub New(xoJegyzek As clsNemzetkoziJegyzek, refRagszam As Long)

        Me.New(xoJegyzek)

        Dim xoKuldemenyBase As clsNemzetkoziBase = moJegyzek.getNemInverzKuldemeny(refRagszam)

        If xoKuldemenyBase Is Nothing Then
            Throw New Exception(clsResManager.GetString(116))
        End If
        If xoKuldemenyBase.bInverzApa Then
            Throw New Exception(clsResManager.GetString(117))
        End If

        ' Rebuilds the candidates a second time after the checks, so the inverse setup starts from
        ' fresh objects.
        Initialize(xoJegyzek)
        SetKuldemenyTipus(clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.InverzTalvotor, xoKuldemenyBase)
        mbInverz = True

    End Sub

    ''' <summary>
    ''' Excludes every candidate first, then re-enables only the variant ids that belong to the
    ''' chosen type. A type with no matching id leaves all six excluded.
    ''' </summary>
    Public Sub SetKuldemenyTipus(kuldTipus As clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus, Optional ByVal oRef As clsNemzetkoziBase = Nothing)

        For Each varazsoltKuldemeny In moKuldemenyek
            varazsoltKuldemeny.SetKizart()
        Next

        For Each varazsoltKuldemeny In moKuldemenyek

            If kuldTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.ElsobbsegiPostaCsomag AndAlso varazsoltKuldemeny.oKuldemeny.SzolgValtozat.sValtozatId = "V_CSE_1" Then
                varazsoltKuldemeny.SetEngedelyez()
            End If
            If kuldTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.EMS AndAlso varazsoltKuldemeny.oKuldemeny.SzolgValtozat.sValtozatId = "V_EMS_1" Then
                varazsoltKuldemeny.SetEngedelyez()
            End If
            If kuldTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.PostaCsomag AndAlso varazsoltKuldemeny.oKuldemeny.SzolgValtozat.sValtozatId = "V_CSG_1" Then
                varazsoltKuldemeny.SetEngedelyez()
            End If
            ' Of the ids created in Initialize, only V_EUP_2 can match here.
            If kuldTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.EuropaPlusz AndAlso (varazsoltKuldemeny.oKuldemeny.SzolgValtozat.sValtozatId = "V_EUP_1" Or varazsoltKuldemeny.oKuldemeny.SzolgValtozat.sValtozatId = "V_EUP_2") Then
                varazsoltKuldemeny.SetEngedelyez()
            End If
            If kuldTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.Talvotor AndAlso varazsoltKuldemeny.oKuldemeny.SzolgValtozat.sValtozatId = "V_HAR_1" Then
                varazsoltKuldemeny.SetEngedelyez()
            End If
            If kuldTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.InverzTalvotor AndAlso varazsoltKuldemeny.oKuldemeny.SzolgValtozat.sValtozatId = "V_HAI_1" Then
                varazsoltKuldemeny.SetEngedelyez()
                ' Only the inverse variant receives the reference item, and only when one is
                ' passed; the constructor that takes a tracking number is the one that passes it.
                If Not oRef Is Nothing Then
                    varazsoltKuldemeny.oKuldemeny.oInverzKapcsolodoKuldemenye = oRef
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns an error text or an empty string. On success it has written the cheapest valid
    ''' candidate's fees, special services and fee type into the entity.
    ''' </summary>
    Public Function SetKuldemenyAdatok(ByRef xoKuldemenyEntity As NemzetkoziKuldemenyEntity, ByRef iImport As Integer) As String

        Try

            ' Picked before the candidates are updated, so it reflects the state left by the
            ' previous call; it is used only to choose the error text below.
            Dim xoKuldemeny As clsNemzetkoziVarazsoltKuldemeny = (From oKuldemeny In moKuldemenyek Order By oKuldemeny.oKuldemeny.AlapSzolg.sSzolgId, oKuldemeny.oKuldemeny.SzolgValtozat.sValtozatId Where oKuldemeny.eState = clsNemzetkoziVarazsoltKuldemeny.meNemzetkoziVarazsoltKuldemenyStatusz.eHelyes Select oKuldemeny).FirstOrDefault

            Dim bResetErrorString As Boolean = False
            If xoKuldemeny Is Nothing Then
                bResetErrorString = True
            End If

            ' When editing, the register item also gets the new weight, category and
            ' undeliverability settings, independent of which candidate wins.
            If Not moBaseToModify Is Nothing Then
                moBaseToModify.SetSuly(xoKuldemenyEntity.Suly)
                moBaseToModify.SetKuldemenyKategoria(xoKuldemenyEntity.KuldemenyKategoria)
                moBaseToModify.SetKuldemenyKategoriaMagyarazat(xoKuldemenyEntity.KuldemenyKategoriaMagyarazat)
                moBaseToModify.SetKezbesithetetlensegRendelkezes(xoKuldemenyEntity.KezbesithetetlensegRendelkezes)
                moBaseToModify.SetKezbesithetetlensegRendelkezesParameter(xoKuldemenyEntity.KezbesithetetlensegRendelkezesParameter)
                moBaseToModify.SetKezbesithetetlensegRendelkezesSzallitasiMod(xoKuldemenyEntity.KezbesithetetlensegRendelkezesSzallitasiMod)
            End If

            Dim sErrString As String = ""
            ' Orders candidates by state, then by variant id descending, so the loop meets
            ' candidates in that order and sErrString keeps the first error under that ordering.
            moKuldemenyek.Sort(Function(x, y) If(x.eState.CompareTo(y.eState) <> 0, x.eState.CompareTo(y.eState), -1 * x.oKuldemeny.SzolgValtozat.sValtozatId.CompareTo(y.oKuldemeny.SzolgValtozat.sValtozatId)))
            For Each kuldV As clsNemzetkoziVarazsoltKuldemeny In moKuldemenyek
                Dim xstrNow As String = ""
                xstrNow = kuldV.SetKuldemenyAdatok(xoKuldemenyEntity, moJegyzek.oFeladoJegyzekEntity, moBaseToModify, iImport, False)
                If String.IsNullOrEmpty(sErrString) AndAlso Not String.IsNullOrEmpty(xstrNow) Then
                    sErrString = xstrNow
                End If
            Next

            ' The winner is the valid candidate with the lowest FizDij_ after the update, not the
            ' one found at the start.
            Dim xoKuldemenyVarazsolt As clsNemzetkoziVarazsoltKuldemeny = (From oKuldemeny In moKuldemenyek Order By oKuldemeny.oKuldemeny.FizDij_ Where oKuldemeny.eState = clsNemzetkoziVarazsoltKuldemeny.meNemzetkoziVarazsoltKuldemenyStatusz.eHelyes Select oKuldemeny).FirstOrDefault
            If (xoKuldemenyVarazsolt Is Nothing) Then
                xoKuldemenyEntity.FizDij = 0
                xoKuldemenyEntity.AlapDij = 0
                ' Example: if V_EMS_1 was valid before this call and none is valid now, its own
                ' sErrorString is returned. If nothing was valid before either, the remembered
                ' msSaveErrorString wins over the loop's first error.
                If bResetErrorString = True Then
                    If Not String.IsNullOrEmpty(msSaveErrorString) Then
                        sErrString = msSaveErrorString
                    End If
                ElseIf Not String.IsNullOrEmpty(xoKuldemeny.sErrorString) Then
                    sErrString = xoKuldemeny.sErrorString
                End If
                ' A zero weight does not overwrite the remembered error, so an empty form does not
                ' erase the last real message.
                If xoKuldemenyEntity.Suly <> 0 Then
                    msSaveErrorString = sErrString
                End If
                Return sErrString
            End If

            xoKuldemenyVarazsolt.UpdateDijInEntity(xoKuldemenyEntity)
            xoKuldemenyEntity.Kulonszolgaltatasok = xoKuldemenyVarazsolt.oKuldemeny.listKulonszolgaltatasok
            xoKuldemenyEntity.DijTipus = xoKuldemenyVarazsolt.oKuldemeny.getDijTipus
            ' A successful calculation forgets the remembered error.
            msSaveErrorString = ""

            Return ""

        Catch ex As Exception
            ' Any exception is reported as this fixed text instead of being thrown.
            Return "Nagy nagy hiba!"
        End Try

    End Function

    ''' <summary>
    ''' Cancels the wizard. In inverse mode it detaches every candidate from the item it was linked
    ''' to, and it always returns an empty string.
    ''' </summary>
    Public Function Megsem()
        If mbInverz Then
            For Each oKuldemeny In moKuldemenyek
                If Not oKuldemeny.oKuldemeny.oInverzKapcsolodoKuldemenye Is Nothing Then
                    oKuldemeny.oKuldemeny.oInverzKapcsolodoKuldemenye = Nothing
                End If
            Next
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Returns the cheapest valid candidate's item; it throws if none is valid.
    ''' </summary>
    Private Function AzEgyetlen() As clsNemzetkoziBase
        Dim xoKuldemenyVarazsolt As clsNemzetkoziVarazsoltKuldemeny = (From oKuldemeny In moKuldemenyek Order By oKuldemeny.oKuldemeny.FizDij_ Where oKuldemeny.eState = clsNemzetkoziVarazsoltKuldemeny.meNemzetkoziVarazsoltKuldemenyStatusz.eHelyes Select oKuldemeny).FirstOrDefault

        If xoKuldemenyVarazsolt Is Nothing Then
            Throw New NullReferenceException(clsResManager.GetString(73))
        Else
            ' When editing, the new item takes over the old item's Entity, so the replacement
            ' keeps the edited entity.
            If moBaseToModify IsNot Nothing Then
                xoKuldemenyVarazsolt.oKuldemeny.Entity = moBaseToModify.Entity
            End If
            Return xoKuldemenyVarazsolt.oKuldemeny
        End If

    End Function

    ''' <summary>
    ''' Order matters. The old item is removed and its inverse link cleared before the new one is
    ''' added. If AddKuldemeny returns an error, the old item is put back in the register and the
    ''' method returns at once with no copies and no save.
    ''' </summary>
    Public Function Lezar(xiDarab As Long, bUVMasol As Boolean, bImport As Boolean) As String

        Dim sRet As String = ""

        Dim xoLock As ISorszamLock
        ' Imports get a dummy serial lock, while interactive saves take a real one.
        If bImport Then
            xoLock = New clsSorszamLockDummy
        Else
            xoLock = New clsSorszamLock
        End If

        Try

            Dim xoNiceNewKuldemeny As clsNemzetkoziBase = AzEgyetlen()

            If moBaseToModify IsNot Nothing Then moJegyzek.RemoveKuldemeny(moBaseToModify)

            If moBaseToModify IsNot Nothing AndAlso xoNiceNewKuldemeny.isInverz Then moJegyzek.ClearKapcsolodoInverz(moBaseToModify)

            xoNiceNewKuldemeny.Vamadatok = ModositottVamadatok
            xoNiceNewKuldemeny.Dokumentumok = ModositottDokumentumok

            sRet = moJegyzek.AddKuldemeny(xoNiceNewKuldemeny)

            If Not String.IsNullOrEmpty(sRet) Then
                If moBaseToModify IsNot Nothing Then moJegyzek.AddKuldemeny(moBaseToModify)
                Return sRet
            End If

            ' After the new item is added, xiDarab further copies are made from it; bUVMasol is
            ' passed on to control what the copy entity carries.
            If xiDarab <> 0 Then
                moJegyzek.KuldemenyMasolas(
                    xoNiceNewKuldemeny.GetEntityForCopy(bUVMasol),
                    xiDarab,
                    False
                    )

            End If

            ' The save's return text becomes the method's result. Inverse links are refreshed only
            ' after the save, and the new entity is recorded as the last one built.
            sRet = moJegyzek.Save(xoLock, bImport)

            moJegyzek.UpdateInverzKapcsolodoKuldemenyek()

            moJegyzek.oUtoljaraVarazsoltEntitas = xoNiceNewKuldemeny.Entity

        Catch ex As Exception
            Throw
        End Try

        Return sRet

    End Function

    ''' <summary>
    ''' Collects the special-service ids offered by valid candidates, both those already requested
    ''' (except variant-type requests) and those selectable. Duplicates and ids in
    ''' ListOfKszDijNelkul are skipped.
    ''' </summary>
    Public Function ValaszthatoKulonszolgok(ByRef iImport As Integer) As List(Of String)
        Dim bExceptInverz As Boolean = False

        ValaszthatoKulonszolgok = New List(Of String)

        For Each Kuldemeny As clsNemzetkoziVarazsoltKuldemeny In moKuldemenyek

            Select Case Kuldemeny.eState


                Case clsNemzetkoziVarazsoltKuldemeny.meNemzetkoziVarazsoltKuldemenyStatusz.eHelyes

                    For Each oIgKSzolg In Kuldemeny.oKuldemeny.IgenybevettKSzolgok.Values
                        If oIgKSzolg.eIgTipus <> clsIgKulonSzolg.EKSzIgTipus.itValtozat _
                            AndAlso Not ValaszthatoKulonszolgok.Contains(oIgKSzolg.KulonSzolg.sKSzolgId) _
                            AndAlso Not clsPBFGlobal.ListOfKszDijNelkul.Contains(oIgKSzolg.KulonSzolg.sKSzolgId) Then
                            ValaszthatoKulonszolgok.Add(oIgKSzolg.KulonSzolg.sKSzolgId)
                        End If
                    Next

                    For Each oKSzolg In Kuldemeny.oKuldemeny.ValaszthatoKSzolgok.Values
                        If Not ValaszthatoKulonszolgok.Contains(oKSzolg.sKSzolgId) _
                                AndAlso Not clsPBFGlobal.ListOfKszDijNelkul.Contains(oKSzolg.sKSzolgId) Then
                            ValaszthatoKulonszolgok.Add(oKSzolg.sKSzolgId)
                        End If
                    Next

            End Select


        Next

        ' K_PSZ is never offered, even when a candidate lists it.
        ValaszthatoKulonszolgok.Remove("K_PSZ")

    End Function

    ''' <summary>
    ''' Unlike the other selections, this includes every candidate that is not excluded, not only
    ''' valid ones; the HashSet removes duplicates across them.
    ''' </summary>
    Public Function GetIgenybevettAlapertelmezettKSzolgok(xoKuldemenyEntity As NemzetkoziKuldemenyEntity) As HashSet(Of String)

        Dim xhsIgBAEK As New HashSet(Of String)

        For Each oKuldemeny In moKuldemenyek
            If oKuldemeny.eState <> clsNemzetkoziVarazsoltKuldemeny.meNemzetkoziVarazsoltKuldemenyStatusz.eKizart Then
                For Each sAEKSzId In oKuldemeny.GetIgenybevettAlapertelmezettKSzolgok(xoKuldemenyEntity)
                    xhsIgBAEK.Add(sAEKSzId)
                Next
            End If
        Next

        Return xhsIgBAEK

    End Function

End Class

End Namespace
