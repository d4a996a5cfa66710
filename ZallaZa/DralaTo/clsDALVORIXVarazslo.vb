' Builds a set of candidate items for one jegyzek, keeps them current as address, COD and item
' data change, and commits the chosen candidate into a shipment. Each candidate is a
' clsDALVORIXVarazsoltKuldemeny whose inner item points back to this object, so the candidate's
' shipment-level questions (weight, count, fees, leader) come through the IMPLSzallitmany members
' here and are forwarded to moSzallitmany. When an existing item is being edited, getTempBase
' substitutes it for the candidate. The usual order is construct, PreSetCimadat, SetCimadat,
' SetKuldemenyAdatok, then Lezar to save or Megsem to cancel. PreSetCimadat takes an address lock
' that Lezar or Megsem releases, and it may exclude base services or return a question answered
' through AtvarazsolValaszIgen or AtvarazsolValaszNem.
Imports Cimiratkitolto.Model
Imports Cimiratkitolto.DataRepository

Namespace DralaTo
    Public Class clsDALVORIXVarazslo
        Implements IMPLSzallitmany

        ''' <summary>
        ''' The candidate items. Only entries in state eHelyes are offered, priced or chosen;
        ''' AlapszolgKizar and AlapszolgEngedelyez switch entries in and out by base service id.
        ''' </summary>
        Private moKuldemenyek As List(Of clsDALVORIXVarazsoltKuldemeny)
        ''' <summary>
        ''' Supplies the payment mode, agreement, feladó entity, shipment lookup, copying and saving
        ''' for every operation here.
        ''' </summary>
        Private moJegyzek As clsDALVORIXJegyzek
        ''' <summary>
        ''' The shipment the item belongs to. It stays Nothing for a new item until SetCimadat runs,
        ''' and most properties return fixed defaults while it is Nothing.
        ''' </summary>
        Private moSzallitmany As clsDALVORIXSzallitmany
        ''' <summary>
        ''' The existing item being edited, or Nothing when a new item is being built. When set, it
        ''' replaces the passed base in all shipment queries through getTempBase.
        ''' </summary>
        Private moBaseToModify As clsDALVORIXBase
        ''' <summary>
        ''' Error text carried across SetKuldemenyAdatok calls. It is reported when no candidate was
        ''' valid even before recalculation, and it is cleared once a valid candidate is found.
        ''' </summary>
        Private msSaveErrorString As String = ""
        ''' <summary>
        ''' Inverse mode set by Reset. When True, PreSetCimadat and SetCimadat force a new shipment.
        ''' </summary>
        Private mbInverz As Boolean
        ''' <summary>
        ''' The single base service id currently excluded. SetUV re-applies it after changing the
        ''' candidates, and a later exclusion overwrites it.
        ''' </summary>
        Private msKizartAlapsz As String = ""
        ''' <summary>
        ''' Address lock held from PreSetCimadat until Lezar or Megsem, or until the next
        ''' LockCimadat call replaces it.
        ''' </summary>
        Private moLockCimadat As ILock = Nothing

        ''' <summary>
        ''' Returns an empty string when the lock is held, otherwise a resource message. The lock is
        ''' keyed by the address text together with the jegyzek id, so the same address in another
        ''' jegyzek does not conflict.
        ''' </summary>
        Private Function LockCimadat(ByVal xoCimadat As clsSzallitmanyCimadat) As String

            ' release any existing lock
            ReleaseCimadatLock()

            ' create new lock
            moLockCimadat = LockManager.createSzallitmanyLock(xoCimadat.ToString(), moJegyzek.JegyzekId)

            ' try to aquire the new lock
            If Not moLockCimadat.aquire() Then
                Dim response As String = clsResManager.GetString(70)
                ' The failed lock is dropped so ReleaseCimadatLock will not release a lock that
                ' was never acquired.
                moLockCimadat = Nothing
                Return response
            End If

            ' An empty result means success; PreSetCimadat treats any other value as a lock
            ' failure.
            Return ""

        End Function

        ''' <summary>
        ''' Can be called repeatedly, because the field is cleared after release and a second call
        ''' does nothing.
        ''' </summary>
        Private Sub ReleaseCimadatLock()
            If moLockCimadat IsNot Nothing Then
                moLockCimadat.release()
                moLockCimadat = Nothing
            End If
        End Sub

        ''' <summary>
        ''' New-item constructor. It creates three UZL candidates, plus two NET candidates when
        ''' bNetCsomag is True, so the list holds 3 or 5 entries. moSzallitmany and moBaseToModify
        ''' stay Nothing.
        ''' </summary>
        Public Sub New(ByVal xoJegyzek As clsDALVORIXJegyzek, ByVal bNetCsomag As Boolean)
            moJegyzek = xoJegyzek
            moKuldemenyek = New List(Of clsDALVORIXVarazsoltKuldemeny)()
            moKuldemenyek.Add(New clsDALVORIXVarazsoltKuldemeny("V_UZL_1", moJegyzek.UVFizmod))
            moKuldemenyek.Add(New clsDALVORIXVarazsoltKuldemeny("V_UZL_2", moJegyzek.UVFizmod))
            moKuldemenyek.Add(New clsDALVORIXVarazsoltKuldemeny("V_UZL_3", moJegyzek.UVFizmod))
            If bNetCsomag Then
                moKuldemenyek.Add(New clsDALVORIXVarazsoltKuldemeny("V_NET_1", moJegyzek.UVFizmod))
                moKuldemenyek.Add(New clsDALVORIXVarazsoltKuldemeny("V_NET_2", moJegyzek.UVFizmod))
            End If
            For Each oVarazsoltKuldemeny In moKuldemenyek
                ' The back-reference routes each candidate's shipment queries to this object
                ' rather than to a real shipment.
                oVarazsoltKuldemeny.oKuldemeny.oSzallitmany = Me
                oVarazsoltKuldemeny.oKuldemeny.SetMegallapodasFuggoAdatok(moJegyzek.oMegallapodas)
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds the same candidate set as the constructor. It then removes the edited item from
        ''' the current shipment and forgets it, so later calls treat the work as a new item.
        ''' </summary>
        Public Sub HardReset(ByVal bNetCsomag As Boolean)
            moKuldemenyek = New List(Of clsDALVORIXVarazsoltKuldemeny)()
            moKuldemenyek.Add(New clsDALVORIXVarazsoltKuldemeny("V_UZL_1", moJegyzek.UVFizmod))
            moKuldemenyek.Add(New clsDALVORIXVarazsoltKuldemeny("V_UZL_2", moJegyzek.UVFizmod))
            moKuldemenyek.Add(New clsDALVORIXVarazsoltKuldemeny("V_UZL_3", moJegyzek.UVFizmod))
            If bNetCsomag Then
                moKuldemenyek.Add(New clsDALVORIXVarazsoltKuldemeny("V_NET_1", moJegyzek.UVFizmod))
                moKuldemenyek.Add(New clsDALVORIXVarazsoltKuldemeny("V_NET_2", moJegyzek.UVFizmod))
            End If
            For Each oVarazsoltKuldemeny In moKuldemenyek
                oVarazsoltKuldemeny.oKuldemeny.oSzallitmany = Me
                oVarazsoltKuldemeny.oKuldemeny.SetMegallapodasFuggoAdatok(moJegyzek.oMegallapodas)
            Next
            ' This uses moSzallitmany, so it relies on a shipment having been set by the edit
            ' constructor or by SetCimadat.
            moSzallitmany.RemoveKuldemeny(moBaseToModify, True, False)
            moBaseToModify = Nothing
        End Sub

        ''' <summary>
        ''' Edit constructor. It builds the default candidates, then finds the entity's shipment and
        ''' its item, which set moSzallitmany and moBaseToModify for all later calls.
        ''' </summary>
        Public Sub New(ByVal xoJegyzek As clsDALVORIXJegyzek, ByVal xoKuldE As Cimiratkitolto.Model.KuldemenyEntity, ByVal bNetCsomag As Boolean)
            Me.New(xoJegyzek, bNetCsomag)
            moSzallitmany = moJegyzek.GetSzallitmany(xoKuldE)
            moBaseToModify = moSzallitmany.getKuldemeny(xoKuldE)
        End Sub

        'Inverz kuldemeny hozzaadasa
        Public Sub New(ByVal xoJegyzek As clsDALVORIXJegyzek, ByVal refRagszam As Long)
            ' Inverse constructor. The reference item is looked up by ragszam among non-inverse
            ' items, and a missing item or one already marked bInverzApa throws. The default
            ' candidates are then replaced by one V_UZL_3 candidate linked to that item.
            Me.New(xoJegyzek, False)
            Dim oMelyikInverz As clsDALVORIXBase = moJegyzek.getNemInverzKuldemeny(refRagszam)
            If oMelyikInverz Is Nothing Then
                Throw New Exception(clsResManager.GetString(116))
            End If
            If oMelyikInverz.bInverzApa Then
                Throw New Exception(clsResManager.GetString(117))
            End If
            ' If the reference item lacks K_CSE, it is fetched for that item's base service and
            ' added. An error text or a missing result throws, leaving the candidate list
            ' unchanged.
            If oMelyikInverz.Item("K_CSE") Is Nothing Then
                Dim sHiba As String = ""
                Dim oKSzolg As clsKulonszolg = clsPBFGlobal.GetKulonSzolg(oMelyikInverz.AlapSzolg.sSzolgId, "K_CSE", sHiba)
                If Not String.IsNullOrEmpty(sHiba) OrElse oKSzolg Is Nothing Then
                    Throw New Exception(clsResManager.GetString(117))
                End If
                oMelyikInverz.UjKulonszolg(oKSzolg, "")
            End If
            ' UVFizmod here is this class's property, which reads the jegyzek's payment mode.
            Dim oInverzVarazsoltKuldemeny As New clsDALVORIXVarazsoltKuldemeny("V_UZL_3", UVFizmod)
            oInverzVarazsoltKuldemeny.oKuldemeny.oSzallitmany = Me
            oInverzVarazsoltKuldemeny.oKuldemeny.SetMegallapodasFuggoAdatok(moJegyzek.oMegallapodas)
            oInverzVarazsoltKuldemeny.oKuldemeny.oInverzKapcsolodoKuldemenye = oMelyikInverz
            ' The list is replaced rather than appended to, so only the inverse candidate remains.
            moKuldemenyek = New List(Of clsDALVORIXVarazsoltKuldemeny)
            moKuldemenyek.Add(oInverzVarazsoltKuldemeny)
        End Sub

        'Uj Ragszamos Inverz kuldemeny hozzaadasa
        Public Sub New(ByVal xoJegyzek As clsDALVORIXJegyzek, ByVal refRagszam As Long, ByVal bNetCsomag As Boolean)
            ' Same checks as the inverse constructor but without adding K_CSE. bNetCsomag only
            ' affects the default list, which is discarded at the end anyway.
            Me.New(xoJegyzek, bNetCsomag)
            Dim oMelyikInverz As clsDALVORIXBase = moJegyzek.getNemInverzKuldemeny(refRagszam)
            If oMelyikInverz Is Nothing Then
                Throw New Exception(clsResManager.GetString(116))
            End If
            If oMelyikInverz.bInverzApa Then
                Throw New Exception(clsResManager.GetString(117))
            End If
            Dim oInverzVarazsoltKuldemeny As New clsDALVORIXVarazsoltKuldemeny("V_UZL_3", UVFizmod)
            oInverzVarazsoltKuldemeny.oKuldemeny.oSzallitmany = Me
            oInverzVarazsoltKuldemeny.oKuldemeny.SetMegallapodasFuggoAdatok(moJegyzek.oMegallapodas)
            oInverzVarazsoltKuldemeny.oKuldemeny.oInverzKapcsolodoKuldemenye = oMelyikInverz
            moKuldemenyek = New List(Of clsDALVORIXVarazsoltKuldemeny)
            moKuldemenyek.Add(oInverzVarazsoltKuldemeny)
        End Sub

        ''' <summary>
        ''' An empty id is ignored, and the remembered id is not cleared. Otherwise the id is
        ''' remembered and every candidate whose base service matches is set to excluded.
        ''' </summary>
        Private Sub AlapszolgKizar(ByVal xsAlapszolg As String)
            If xsAlapszolg = "" Then Exit Sub
            msKizartAlapsz = xsAlapszolg
            For Each moKuldemeny As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek
                If moKuldemeny.oKuldemeny.AlapSzolg.sSzolgId = xsAlapszolg Then
                    moKuldemeny.SetKizart()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Clears the remembered id only when it matches, so enabling A_176_NET leaves a remembered
        ''' A_175_UZL exclusion in place. All matching candidates are re-enabled.
        ''' </summary>
        Private Sub AlapszolgEngedelyez(ByVal xsAlapszolg As String)
            If xsAlapszolg = "" Then Exit Sub
            If msKizartAlapsz = xsAlapszolg Then
                msKizartAlapsz = ""
            End If
            For Each moKuldemeny As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek
                If moKuldemeny.oKuldemeny.AlapSzolg.sSzolgId = xsAlapszolg Then
                    moKuldemeny.SetEngedelyez()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Checks whether an A_176_NET item can be turned into a UZL candidate within its target
        ''' shipment. Any other base service throws. With bDoIt False it is only a trial; with True
        ''' the item is replaced.
        ''' </summary>
        Private Function Atvarazsolhato(ByVal xoDALVORIXBase As clsDALVORIXBase _
                                       , ByVal xoCelSzallitmany As clsDALVORIXSzallitmany _
                                       , ByVal bDoIt As Boolean) As Boolean
            If xoDALVORIXBase.AlapSzolg.sSzolgId <> "A_176_NET" Then
                Throw New Exception(clsResManager.GetString(71))
            End If
            Dim oNewVarazsoltKuldemeny As clsDALVORIXVarazsoltKuldemeny
            ' A nonzero COD amount selects V_UZL_2; for example an amount of 5000 gives V_UZL_2,
            ' while 0 gives V_UZL_1.
            If xoDALVORIXBase.dUVOsszeg <> 0 Then
                oNewVarazsoltKuldemeny = New clsDALVORIXVarazsoltKuldemeny("V_UZL_2", UVFizmod)
            Else
                oNewVarazsoltKuldemeny = New clsDALVORIXVarazsoltKuldemeny("V_UZL_1", UVFizmod)
            End If

            oNewVarazsoltKuldemeny.oKuldemeny.oSzallitmany = xoCelSzallitmany
            oNewVarazsoltKuldemeny.oKuldemeny.SetMegallapodasFuggoAdatok(moJegyzek.oMegallapodas)
            ' The candidate joins the target shipment and takes its address before the item data
            ' are loaded, so its checks run against that shipment.
            oNewVarazsoltKuldemeny.oKuldemeny.SetCimadat(xoCelSzallitmany.oCimadat)

            ' The item's own entity is loaded with no base to modify and no import flag. Any error
            ' text makes the conversion impossible.
            Dim slastError As String = oNewVarazsoltKuldemeny.SetKuldemenyAdatok(xoDALVORIXBase.Entity, moJegyzek.oFeladoJegyzekEntity, Nothing, 0, False)
            If slastError <> "" Then
                Return False
            End If

            If bDoIt Then
                xoCelSzallitmany.RemoveKuldemeny(xoDALVORIXBase, True, False)
                ' The new candidate reuses the old item's entity, so the replacement keeps the
                ' same entity object rather than creating a new one.
                oNewVarazsoltKuldemeny.oKuldemeny.Entity = xoDALVORIXBase.Entity
                xoCelSzallitmany.AddKuldemeny(oNewVarazsoltKuldemeny.oKuldemeny, True)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Follows a "yes" to the question from PreSetCimadat. When the item is new or goes to
        ''' another shipment, that shipment must hold exactly one item, which is converted;
        ''' A_176_NET candidates are then excluded for this item.
        ''' </summary>
        Public Sub AtvarazsolValaszIgen(ByVal xoCimadat As clsSzallitmanyCimadat)
            Dim oNewSzallitmany As clsDALVORIXSzallitmany = moJegyzek.GetSzallitmany(xoCimadat, False, False)
            If moBaseToModify Is Nothing OrElse Not moSzallitmany.Equals(oNewSzallitmany) Then
                If oNewSzallitmany.dSzallitmanyDarab(Nothing) <> 1 Then
                    Throw New Exception(clsResManager.GetString(71))
                End If
                Atvarazsolhato(oNewSzallitmany.getFirstKuldemeny, oNewSzallitmany, True)
                AlapszolgKizar("A_176_NET")
            End If
        End Sub

        ''' <summary>
        ''' Follows a "no" to that question. The conversion is skipped and A_175_UZL candidates are
        ''' excluded instead.
        ''' </summary>
        Public Sub AtvarazsolValaszNem(ByVal xoCimadat As clsSzallitmanyCimadat)
            AlapszolgKizar("A_175_UZL")
        End Sub

        ''' <summary>
        ''' Locks the address and decides whether the item needs a new shipment and which base
        ''' services stay available. It returns an empty string, or a resource question when the
        ''' single item in the target shipment could be converted. bUjSzallitmany is ByRef, so the
        ''' caller receives the decision for SetCimadat. A lock failure throws
        ''' clsCimadatLockException.
        ''' </summary>
        Public Function PreSetCimadat(ByVal xoCimadat As clsSzallitmanyCimadat, ByRef bUjSzallitmany As Boolean) As String
            ' Inverse mode or delivery place "CS" always forces a new shipment, whatever the
            ' caller passed in.
            If mbInverz Or xoCimadat.sKezbesitesHelye = "CS" Then
                bUjSzallitmany = True
            End If

            ' try to allock
            Dim slockResult As String = LockCimadat(xoCimadat)
            ' The lock message travels in the exception, and no shipment decisions are made.
            If slockResult <> "" Then
                Throw New clsCimadatLockException(slockResult)
            End If

            Dim sReturn As String = ""
            If Not bUjSzallitmany Then
                Dim moNewSzallitmany As clsDALVORIXSzallitmany = Nothing
                ' When editing and the address is unchanged, the item stays in the shipment it
                ' already belongs to.
                If Not moBaseToModify Is Nothing Then
                    If moBaseToModify.oSzallitmany.oCimadat.Equals(xoCimadat) Then
                        moNewSzallitmany = moJegyzek.GetSzallitmany(moBaseToModify.Entity)
                    End If
                End If
                If moNewSzallitmany Is Nothing Then

                    ' An edited item that is not A_175_UZL and moves to another address gets
                    ' A_175_UZL excluded and is forced into a new shipment.
                    If Not moBaseToModify Is Nothing AndAlso moBaseToModify.AlapSzolg.sSzolgId <> "A_175_UZL" Then
                        AlapszolgKizar("A_175_UZL")
                        bUjSzallitmany = True
                    End If

                    moNewSzallitmany = moJegyzek.GetSzallitmany(xoCimadat, bUjSzallitmany, True)
                End If
                ' The new item or changed shipment case. The target's existing items decide the
                ' outcome.
                If moBaseToModify Is Nothing OrElse Not moSzallitmany.Equals(moNewSzallitmany) Then
                    Dim moKuldemeny As clsDALVORIXBase = moNewSzallitmany.getFirstKuldemeny
                    ' A target shipment that starts with an inverse item is never joined; a new
                    ' shipment is used instead.
                    If Not moKuldemeny Is Nothing AndAlso moKuldemeny.isInverz Then
                        bUjSzallitmany = True
                    Else

                        Dim iDarab As Long = moNewSzallitmany.dSzallitmanyDarab(Nothing)

                        Select Case iDarab
                            Case 0
                                ' semmi nem tortenik
                            Case 1
                                ' With one item in the target: if the jegyzek has more than one
                                ' matching NET non-inverse shipment for this address, a new
                                ' shipment is used. Otherwise an A_175_UZL item excludes NET, a
                                ' convertible item returns the question, and anything else forces
                                ' a new shipment.
                                If moJegyzek.GetSzallitmanyDarab1NETNemInverz(xoCimadat) > 1 Then
                                    bUjSzallitmany = True
                                Else

                                    If moNewSzallitmany.getFirstKuldemeny.AlapSzolg.sSzolgId = "A_175_UZL" Then

                                        AlapszolgKizar("A_176_NET")

                                    ElseIf Atvarazsolhato(moKuldemeny, moNewSzallitmany, False) Then

                                        ' Only a trial conversion ran here; the real change
                                        ' happens in AtvarazsolValaszIgen if the user agrees.
                                        sReturn = clsResManager.GetString(72)
                                    Else

                                        bUjSzallitmany = True

                                    End If

                                End If
                            Case Else
                                ' With two or more items already in the target, NET candidates are
                                ' excluded and the item joins that shipment.
                                AlapszolgKizar("A_176_NET")
                        End Select

                    End If

                Else


                    ' Staying in the edited item's own shipment. A count of 0 would mean the item
                    ' is missing from it, so an exception is thrown. A count of 1 is just this
                    ' item, returned with no exclusions, and more than one excludes NET.
                    Select Case moNewSzallitmany.dSzallitmanyDarab(Nothing)
                        Case 0
                            Throw New Exception("Ilyen nem lehet, diszkrepancia van!")
                        Case 1
                            Return ""
                        Case Else
                            AlapszolgKizar("A_176_NET")
                    End Select

                End If

            Else
                ' A new shipment lifts an earlier A_176_NET exclusion, so NET candidates can be
                ' offered again.
                AlapszolgEngedelyez("A_176_NET")
            End If
            Return sReturn
        End Function

        ''' <summary>
        ''' Chooses the target shipment, moves the edited item into it when it changes, and pushes
        ''' the address to every candidate and to the edited item. It always returns an empty
        ''' string. bUjSzallitmany is ByVal here, so forcing it does not reach the caller.
        ''' </summary>
        Public Function SetCimadat(ByVal xoCimadat As clsSzallitmanyCimadat, ByVal bUjSzallitmany As Boolean) As String
            If mbInverz Or xoCimadat.sKezbesitesHelye = "CS" Then
                bUjSzallitmany = True
            End If
            Dim oUjSzallitmany As clsDALVORIXSzallitmany
            If Not moBaseToModify Is Nothing Then
                Dim oLastCimadat As clsSzallitmanyCimadat = moBaseToModify.oSzallitmany.oCimadat
                ' An unchanged address keeps the edited item's own shipment, even if
                ' bUjSzallitmany is True.
                If oLastCimadat.Equals(xoCimadat) Then
                    oUjSzallitmany = moBaseToModify.oSzallitmany
                Else
                    oUjSzallitmany = moJegyzek.GetSzallitmany(xoCimadat, bUjSzallitmany, True)
                End If
            Else
                oUjSzallitmany = moJegyzek.GetSzallitmany(xoCimadat, bUjSzallitmany, True)
            End If

            ' A new item simply adopts the target shipment. An edited item that changes shipment
            ' is removed from the old one and added to the new one before the field is switched.
            If moSzallitmany Is Nothing Then
                moSzallitmany = oUjSzallitmany
            ElseIf Not moSzallitmany.Equals(oUjSzallitmany) Then
                If Not moBaseToModify Is Nothing Then
                    moSzallitmany.RemoveKuldemeny(moBaseToModify, True, True)
                    oUjSzallitmany.AddKuldemeny(moBaseToModify, True)
                End If
                moSzallitmany = oUjSzallitmany
            End If
            For Each oVarazsoltKuldemeny As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek
                oVarazsoltKuldemeny.oKuldemeny.SetCimadat(xoCimadat)
            Next
            If Not moBaseToModify Is Nothing Then
                moBaseToModify.SetCimadat(xoCimadat)
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Applies the COD switch to every candidate, then re-applies the remembered exclusion so a
        ''' candidate reset by SetUV does not become available again.
        ''' </summary>
        Private Sub SetUV(ByVal bUV As Boolean)
            For Each moKuldemeny As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek
                moKuldemeny.SetUV(bUV, mbInverz)
            Next
            AlapszolgKizar(msKizartAlapsz)
        End Sub

        ''' <summary>
        ''' Only updates the flag and the candidates; shipment choice reads mbInverz later, in
        ''' PreSetCimadat and SetCimadat.
        ''' </summary>
        Public Sub Reset(ByVal bInverz As Boolean)
            mbInverz = bInverz
            For Each moKuldemeny As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek
                moKuldemeny.SetInverz(bInverz)
            Next
        End Sub

        ''' <summary>
        ''' Clears the chosen special services on each candidate.
        ''' </summary>
        Public Sub RemoveValasztottKSzolgok(ByRef xoKuldemenyEntity As Cimiratkitolto.Model.KuldemenyEntity)
            For Each oVK As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek
                oVK.RemoveValasztottKSzolgok()
            Next
            moKuldemenyek.OrderBy(Function(e) e.oKuldemeny.FizDij_).Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes).Select(Function(e) e).FirstOrDefault()

        End Sub

        ''' <summary>
        ''' Recalculates every candidate from the entity and writes the cheapest valid one's fees,
        ''' special services and fee type back into the entity. It returns an empty string on
        ''' success or an error text. When nothing is valid, the entity's fees are set to 0. Any
        ''' exception is turned into a fixed message instead of being thrown.
        ''' </summary>
        Public Function SetKuldemenyAdatok(ByRef xoKuldemenyEntity As Cimiratkitolto.Model.KuldemenyEntity, ByRef iImport As Integer) As String
            Try

                ' This is a snapshot of the first valid candidate before recalculation, ordered by
                ' base service and then variant id. It is used only to pick the error text if no
                ' candidate is valid afterwards.
                Dim oBestVK As clsDALVORIXVarazsoltKuldemeny = moKuldemenyek _
                .OrderBy(Function(e) e.oKuldemeny.AlapSzolg.sSzolgId _
                         ).ThenBy(Function(e) e.oKuldemeny.SzolgValtozat.sValtozatId _
                                  ).Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes _
                                          ).Select(Function(e) e _
                                                   ).FirstOrDefault()

                Dim bNullVK As Boolean = False
                If oBestVK Is Nothing Then
                    bNullVK = True
                End If
                ' The edited item takes the new weight first, so shipment weight queries made by
                ' the candidates see it.
                If Not moBaseToModify Is Nothing Then
                    moBaseToModify.SetSuly(xoKuldemenyEntity.Suly)
                End If
                Dim msslasterror As String = ""
                ' COD is on when the amount is nonzero or K_UVT is selected; for example an amount
                ' of 0 with K_UVT still turns it on.
                If xoKuldemenyEntity.UvOsszeg <> 0 Or xoKuldemenyEntity.Kulonszolgaltatasok.Contains("K_UVT") Then
                    SetUV(True)
                Else
                    SetUV(False)
                End If
                ' Orders by state first, then by variant id in descending order, so among equal
                ' states "V2" comes before "V1". This sets the order in which candidates are
                ' recalculated and which error text is seen first.
                moKuldemenyek.Sort(Function(x, y) If(x.eState.CompareTo(y.eState) <> 0, x.eState.CompareTo(y.eState), -1 * x.oKuldemeny.SzolgValtozat.sValtozatId.CompareTo(y.oKuldemeny.SzolgValtozat.sValtozatId)))

                For Each moKuldemeny As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek

                    Dim slasterrortemp As String = String.Empty
                    slasterrortemp = moKuldemeny.SetKuldemenyAdatok(xoKuldemenyEntity, moJegyzek.oFeladoJegyzekEntity, moBaseToModify, iImport, False)
                    ' Only the first non-empty error text is kept; later ones are ignored.
                    If String.IsNullOrEmpty(msslasterror) AndAlso Not String.IsNullOrEmpty(slasterrortemp) Then msslasterror = slasterrortemp

                Next

                ' The cheapest valid candidate by FizDij_ wins. When several are tied, OrderBy
                ' keeps their current list order, which is the sorted order from above.
                Dim oJoDija As clsDALVORIXVarazsoltKuldemeny = moKuldemenyek.OrderBy(Function(e) e.oKuldemeny.FizDij_).Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes).Select(Function(e) e).FirstOrDefault()

                If oJoDija Is Nothing Then
                    xoKuldemenyEntity.FizDij = 0
                    xoKuldemenyEntity.AlapDij = 0
                    ' When no candidate was valid before recalculation, the saved error from an
                    ' earlier call is used; otherwise the snapshot candidate's own error text is
                    ' used. If neither is available, the first recalculation error remains.
                    If bNullVK Then
                        If Not String.IsNullOrEmpty(msSaveErrorString) Then
                            msslasterror = msSaveErrorString
                        End If
                    Else
                        If Not String.IsNullOrEmpty(oBestVK.sErrorString) Then
                            msslasterror = oBestVK.sErrorString
                        End If
                    End If
                    ' With a weight of 0 the saved error is left unchanged, so it is not
                    ' overwritten by results for an item with no weight entered.
                    If xoKuldemenyEntity.Suly <> 0 Then
                        msSaveErrorString = msslasterror
                    End If
                    Return msslasterror
                End If

                oJoDija.UpdateDijInEntity(xoKuldemenyEntity)
                xoKuldemenyEntity.Kulonszolgaltatasok = oJoDija.oKuldemeny.listKulonszolgaltatasok()
                xoKuldemenyEntity.DijTipus = oJoDija.oKuldemeny.getDijTipus()

                ' A successful selection clears the carried error, so a later failure does not
                ' repeat it.
                msSaveErrorString = ""

                Return ""

            Catch ex As Exception

                ' Every exception becomes this one fixed text, and the exception details are not
                ' kept.
                Return "Nagy nagy hiba!"

            End Try

        End Function

        ''' <summary>
        ''' Returns the selectable storage periods as strings. It returns only "0" for inverse
        ''' items, for any of the listed special services, or for weight over 40000. Otherwise it
        ''' returns the union of the valid candidates' comma-separated lists, without empty or
        ''' repeated entries, sorted numerically. With no valid candidate the list is empty.
        ''' </summary>
        Public Function ValaszthatoOrzIdok(ByVal xoKuldemeny As Cimiratkitolto.Model.KuldemenyEntity) As List(Of String)

            Dim otOZ As New List(Of String)

            If xoKuldemeny.IsInverz OrElse xoKuldemeny.Kulonszolgaltatasok.Contains("K_ZSK") OrElse _
                xoKuldemeny.Kulonszolgaltatasok.Contains("K_ESZ") OrElse xoKuldemeny.Kulonszolgaltatasok.Contains("K_AAA") OrElse _
                xoKuldemeny.Kulonszolgaltatasok.Contains("K_EKE") OrElse xoKuldemeny.Kulonszolgaltatasok.Contains("K_INV") Then

                otOZ.Add("0")
                Return otOZ

            End If

            If xoKuldemeny.Suly > 40000 Then
                otOZ.Add("0")
                Return otOZ
            End If

            For Each moKuldemeny As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek

                If moKuldemeny.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes Then

                    Dim svalOZ() As String = moKuldemeny.oKuldemeny.ValaszthatoOrzIdok().Split(","c)

                    For Each sOZ As String In svalOZ
                        If Not String.IsNullOrEmpty(sOZ) Then
                            If Not otOZ.Contains(sOZ) Then
                                otOZ.Add(sOZ)
                            End If
                        End If
                    Next

                End If

            Next

            ' Sorting is numeric, so "5,10" and "10,15" give 5, 10, 15 rather than the string
            ' order 10, 15, 5. Every entry must be convertible by CLng.
            otOZ.Sort(Function(x, y) CLng(x).CompareTo(CLng(y)))

            Return otOZ

        End Function

        ''' <summary>
        ''' Returns the cheapest valid candidate, limited to the given variant id unless it is
        ''' empty. Finding none throws NullReferenceException with a resource message. When editing,
        ''' the candidate takes the edited item's entity.
        ''' </summary>
        Private Function AzEgyetlen(ByVal sValtozatId As String) As clsDALVORIXBase
            Dim Egyetlen As clsDALVORIXVarazsoltKuldemeny = moKuldemenyek.OrderBy(Function(e) e.oKuldemeny.FizDij_).Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes).Select(Function(e) e).Where(Function(e) If(sValtozatId <> "", e.oKuldemeny.SzolgValtozat.sValtozatId = sValtozatId, True)).FirstOrDefault()
            If Egyetlen Is Nothing Then
                Throw New NullReferenceException(clsResManager.GetString(73))
            End If
            If Not moBaseToModify Is Nothing Then
                Egyetlen.oKuldemeny.Entity = moBaseToModify.Entity
            End If
            Return Egyetlen.oKuldemeny
        End Function

        ''' <summary>
        ''' Lists one entity per base service among valid candidates, in ascending fee order. An
        ''' entry is added whenever the base service differs from the one just before it, so
        ''' services ordered X, Y, X give three entries.
        ''' </summary>
        Public Function SzobajohetoAlapszolgok() As List(Of Cimiratkitolto.Model.KuldemenyEntity)
            Dim ret As New List(Of Cimiratkitolto.Model.KuldemenyEntity)
            Dim vkList As List(Of clsDALVORIXVarazsoltKuldemeny) = moKuldemenyek.OrderBy(Function(e) e.oKuldemeny.FizDij_).Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes).Select(Function(e) e).ToList()
            Dim sLastAlapszolg As String = ""
            For Each oVK As clsDALVORIXVarazsoltKuldemeny In vkList
                If sLastAlapszolg <> oVK.oKuldemeny.AlapSzolg.sSzolgId Then
                    Dim oKuldE As New Cimiratkitolto.Model.KuldemenyEntity()
                    oKuldE.Alapszolgaltatas = oVK.oKuldemeny.AlapSzolg.sSzolgId
                    oVK.UpdateDijInEntity(oKuldE)
                    sLastAlapszolg = oVK.oKuldemeny.AlapSzolg.sSzolgId
                    oKuldE.Tipus = oVK.oKuldemeny.AlapSzolg.sSzolgId
                    oKuldE.SzolgValtozat = oVK.oKuldemeny.SzolgValtozat.sValtozatId
                    ret.Add(oKuldE)
                End If
            Next
            Return ret
        End Function

        ''' <summary>
        ''' Cancels the work. It releases the address lock and, in inverse mode, unlinks the
        ''' candidates from their reference item. The returned value is always an empty string.
        ''' </summary>
        Public Function Megsem() As Object
            ReleaseCimadatLock()
            If mbInverz Then

                For Each moKsK As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek

                    If moKsK.oKuldemeny.oInverzKapcsolodoKuldemenye IsNot Nothing Then

                        moKsK.oKuldemeny.oInverzKapcsolodoKuldemenye = Nothing

                    End If

                Next

            End If
            Return ""
        End Function

        ''' <summary>
        ''' Commits the chosen candidate. It releases the lock, replaces the edited item in the
        ''' shipment, adds xiDarab copies, saves the jegyzek and refreshes the inverse links. A
        ''' non-empty result from AddKuldemeny is returned before anything is saved. Exceptions pass
        ''' through unchanged.
        ''' </summary>
        Public Function Lezar(ByVal sValtozatId As String, ByVal xiDarab As Long, ByVal bUVMasol As Boolean, ByVal bAlapertelmezettSzallitmanyKezeles As Boolean, ByVal bImport As Boolean) As String

            Dim sReturn As String = ""
            Dim lockDummy As ISorszamLock
            ' Imports save with a dummy sequence-number lock; interactive saves use the real
            ' clsSorszamLock.
            If bImport Then
                lockDummy = New clsSorszamLockDummy()
            Else
                lockDummy = New clsSorszamLock()
            End If

            Try
                '-------------------------------------------
                'kiteve lenyeg szerintem ha a darabszam nulla,
                'akkor semmi ertelme ott lefoglalni egy vonalkodot.
                '--------------------------------------------

                ReleaseCimadatLock()

                Dim oBase As clsDALVORIXBase = AzEgyetlen(sValtozatId)

                Dim bSzallitmanyKialakithato As Boolean
                ' For the DARAB fee type, whether copies may form a shipment follows the caller's
                ' default; otherwise it follows the chosen candidate's own flag.
                If oBase.getDijTipus = "DARAB" Then
                    bSzallitmanyKialakithato = bAlapertelmezettSzallitmanyKezeles
                Else
                    bSzallitmanyKialakithato = oBase.bSzallitmanyKezelt
                End If

                If Not moBaseToModify Is Nothing Then

                    ' An inverse choice first clears the edited item's inverse link. When both
                    ' items are inverse, the link is carried over to the new item.
                    If oBase.isInverz Then
                        moJegyzek.ClearKapcsolodoInverz(moBaseToModify)
                    End If

                    If oBase.isInverz AndAlso moBaseToModify.isInverz Then
                        oBase.oInverzKapcsolodoKuldemenye = moBaseToModify.oInverzKapcsolodoKuldemenye
                    End If

                    ' The old item leaves the shipment before the new one is added, so the
                    ' shipment never holds both.
                    moSzallitmany.RemoveKuldemeny(moBaseToModify, True, False)
                End If

                sReturn = moSzallitmany.AddKuldemeny(oBase, True)

                If Not String.IsNullOrEmpty(sReturn) Then
                    Return sReturn
                End If

                moSzallitmany.UpdateSzallitmany(oBase.bSzallitmanyKezelt)

                ' A count of 0 makes no copies; otherwise xiDarab copies of the chosen item are
                ' added to the same shipment.
                If xiDarab <> 0 Then
                    moJegyzek.KuldemenyMasolas(oBase.GetEntityForCopy(bUVMasol), xiDarab, moSzallitmany, False, bSzallitmanyKialakithato)
                End If

                sReturn = moJegyzek.Save(lockDummy)
                ' Links are refreshed after saving, and the saved entity is recorded as the last
                ' one built.
                moJegyzek.UpdateInverzKapcsolodoKuldemenyek()
                moJegyzek.oUtoljaraVarazsoltEntitas = oBase.Entity

            Catch ex As Exception
                Throw
            End Try

            Return sReturn

        End Function

        ''' <summary>
        ''' When editing, this always returns the edited item and ignores the argument, so shipment
        ''' queries count the existing item's place rather than a candidate's.
        ''' </summary>
        Private Function getTempBase(ByVal xoBase As clsDALVORIXBase) As clsDALVORIXBase
            If moBaseToModify Is Nothing Then
                getTempBase = xoBase
            Else
                getTempBase = moBaseToModify
            End If
        End Function

        ''' <summary>
        ''' Shipment weight including this item. When editing it uses the edited item; otherwise it
        ''' uses the first valid candidate in list order. It returns 0 when there is no valid
        ''' candidate.
        ''' </summary>
        Public ReadOnly Property dSzallitmanyOsszSuly() As Decimal
            Get
                If Not moBaseToModify Is Nothing Then
                    Return dSzallitmanySuly(Nothing)
                End If
                Dim oKsK As clsDALVORIXVarazsoltKuldemeny = moKuldemenyek.Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes).Select(Function(e) e).FirstOrDefault()
                If Not oKsK Is Nothing Then
                    Return dSzallitmanySuly(oKsK.oKuldemeny)
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 when no shipment is set yet.
        ''' </summary>
        ReadOnly Property dSzallitmanySuly(ByVal xoBase As clsDALVORIXBase) As Decimal Implements IMPLSzallitmany.dSzallitmanySuly
            Get
                If moSzallitmany Is Nothing Then
                    Return 0
                Else
                    Return moSzallitmany.dSzallitmanySuly(getTempBase(xoBase))
                End If
            End Get
        End Property

        ''' <summary>
        ''' Item count of the shipment for the first valid candidate. It returns 0 when there is no
        ''' shipment or no valid candidate.
        ''' </summary>
        Public ReadOnly Property iSzallitmanyKuldemenyekSzama() As Integer
            Get
                If Not moSzallitmany Is Nothing Then
                    Dim oKsK As clsDALVORIXVarazsoltKuldemeny = moKuldemenyek.Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes).Select(Function(e) e).FirstOrDefault()
                    If Not oKsK Is Nothing Then
                        Return moSzallitmany.dSzallitmanyDarab(getTempBase(oKsK.oKuldemeny))
                    End If
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Same as iSzallitmanyKuldemenyekSzama, but uses the shipment's UVSZ count.
        ''' </summary>
        Public ReadOnly Property iSzallitmanyKuldemenyekSzama_UVSZ() As Integer
            Get
                If Not moSzallitmany Is Nothing Then
                    Dim oKsK As clsDALVORIXVarazsoltKuldemeny = moKuldemenyek.Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes).Select(Function(e) e).FirstOrDefault()
                    If Not oKsK Is Nothing Then
                        Return moSzallitmany.dSzallitmanyDarab_UVSZ(getTempBase(oKsK.oKuldemeny))
                    End If
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Without a shipment the getter returns 0 and the setter does nothing.
        ''' </summary>
        Public Property SzallitmanySorszam() As Integer Implements IMPLSzallitmany.SzallitmanySorszam
            Get
                If Not moSzallitmany Is Nothing Then
                    Return moSzallitmany.SzallitmanySorszam
                End If
                Return 0
            End Get
            Set(ByVal value As Integer)
                If Not moSzallitmany Is Nothing Then
                    moSzallitmany.SzallitmanySorszam = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns False when no shipment is set.
        ''' </summary>
        ReadOnly Property bSzallitmanyEgyutesKezbesitese() As Boolean
            Get
                If Not moSzallitmany Is Nothing Then
                    Return moSzallitmany.bSzallitmanyEgyutesKezbesitese()
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property iSzallitmanySorszam() As Integer
            Get
                If Not moSzallitmany Is Nothing Then
                    Return moSzallitmany.SzallitmanySorszam
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' When editing, the edited item's fee is swapped for the cheapest valid candidate's: a
        ''' shipment fee of 1000 with the item at 300 and the candidate at 250 gives 950. A new item
        ''' asks the shipment for its fee with the candidate included. Returns 0 when there is no
        ''' valid candidate.
        ''' </summary>
        ReadOnly Property dSzallitmanyOsszDij() As Decimal
            Get
                If Not moBaseToModify Is Nothing Then
                    Dim oKsK As clsDALVORIXVarazsoltKuldemeny = moKuldemenyek.OrderBy(Function(e) e.oKuldemeny.FizDij_).Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes).Select(Function(e) e).FirstOrDefault()
                    Dim fDij As Decimal = dSzallitmanyDij(Nothing)
                    If Not oKsK Is Nothing Then
                        fDij = fDij - moBaseToModify.FizDij_ + oKsK.oKuldemeny.FizDij_
                    End If
                    Return fDij
                Else
                    Dim oKsK As clsDALVORIXVarazsoltKuldemeny = moKuldemenyek.OrderBy(Function(e) e.oKuldemeny.FizDij_).Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes).Select(Function(e) e).FirstOrDefault()
                    If Not oKsK Is Nothing Then
                        Return dSzallitmanyDij(oKsK.oKuldemeny)
                    End If
                    Return Nothing
                End If
            End Get
        End Property

        ReadOnly Property dSzallitmanyDij(ByVal xoBase As clsDALVORIXBase) As Decimal Implements IMPLSzallitmany.dSzallitmanyDij
            Get
                If moSzallitmany Is Nothing Then
                    Return 0
                Else
                    Return moSzallitmany.dSzallitmanyDij(getTempBase(xoBase))
                End If
            End Get
        End Property

        ''' <summary>
        ''' Without a shipment this returns the item's own delivery fee. With no item either, it
        ''' falls through to the default of 0.
        ''' </summary>
        ReadOnly Property dSzallitasiDij(ByVal xoBase As clsDALVORIXBase, ByVal xoNewBase As clsDALVORIXBase) As Decimal Implements IMPLSzallitmany.dSzallitasiDij
            Get
                If moSzallitmany Is Nothing Then
                    If Not xoBase Is Nothing Then
                        Return xoBase.dSzallitasiDij()
                    End If
                Else
                    Return moSzallitmany.dSzallitasiDij(getTempBase(xoBase), xoNewBase)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same fallback pattern as dSzallitasiDij, using the item's dEUtDij value.
        ''' </summary>
        ReadOnly Property dSzallitmanyOsszEUtDij(ByVal xoBase As clsDALVORIXBase, ByVal xoNewBase As clsDALVORIXBase) As Decimal Implements IMPLSzallitmany.dSzallitmanyOsszEUtDij
            Get
                If moSzallitmany Is Nothing Then
                    If Not xoBase Is Nothing Then
                        Return xoBase.dEUtDij
                    End If
                Else
                    Return moSzallitmany.dSzallitmanyOsszEUtDij(getTempBase(xoBase), xoNewBase)
                End If
            End Get
        End Property

        Public ReadOnly Property bVanFizDijjalNoveltASzallitmanyban() As Boolean
            Get
                Dim oKsK As clsDALVORIXVarazsoltKuldemeny = moKuldemenyek.Where(Function(e) e.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes).Select(Function(e) e).FirstOrDefault()
                If Not oKsK Is Nothing Then
                    Return bVanFizDijjalNoveltASzallitmanyban(oKsK.oKuldemeny)
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The item's own flag is enough to return True; only otherwise is the shipment asked.
        ''' Without a shipment the item's flag alone decides.
        ''' </summary>
        ReadOnly Property bVanFizDijjalNoveltASzallitmanyban(ByVal xoBase As clsDALVORIXBase) As Boolean
            Get
                If moSzallitmany Is Nothing Then
                    Return xoBase.bFizdijjalNoveltUV
                Else
                    If xoBase.bFizdijjalNoveltUV Then
                        Return True
                    Else
                        Return moSzallitmany.bVanFizDijjalNoveltASzallitmanyban(getTempBase(xoBase))
                    End If

                End If
            End Get
        End Property

        ''' <summary>
        ''' Without a shipment the item counts as a shipment of 1.
        ''' </summary>
        ReadOnly Property dSzallitmanyDarab(ByVal xoBase As clsDALVORIXBase) As Long Implements IMPLSzallitmany.dSzallitmanyDarab
            Get
                If moSzallitmany Is Nothing Then
                    Return 1
                Else
                    Return moSzallitmany.dSzallitmanyDarab(getTempBase(xoBase))
                End If
            End Get
        End Property

        ReadOnly Property dSzallitmanyDarab_UVSZ(ByVal xoBase As clsDALVORIXBase) As Long Implements IMPLSzallitmany.dSzallitmanyDarab_UVSZ
            Get
                If moSzallitmany Is Nothing Then
                    Return 0
                Else
                    Return moSzallitmany.dSzallitmanyDarab_UVSZ(getTempBase(xoBase))
                End If
            End Get
        End Property

        ''' <summary>
        ''' Without a shipment the item leads itself.
        ''' </summary>
        Function getVezer(ByVal xoBase As clsDALVORIXBase) As clsDALVORIXBase Implements IMPLSzallitmany.getVezer
            If moSzallitmany Is Nothing Then
                Return xoBase
            Else
                Return moSzallitmany.getVezer(getTempBase(xoBase))
            End If
        End Function

        ReadOnly Property iOsszesitettRaklapDarabszam(ByVal xoBase As clsDALVORIXBase, ByVal xoNewBase As clsDALVORIXBase) As Long Implements IMPLSzallitmany.iOsszesitettRaklapDarabszam
            Get
                If moSzallitmany Is Nothing Then
                    Return 0
                Else
                    Return moSzallitmany.iOsszesitettRaklapDarabszam(getTempBase(xoBase), xoNewBase)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Collects default special services from every candidate that is not excluded, which
        ''' includes states other than eHelyes. The HashSet removes duplicates.
        ''' </summary>
        Public Function GetIgenybevettAlapertelmezettKSzolgok(ByVal xoKuldemenyEntity As Cimiratkitolto.Model.KuldemenyEntity) As HashSet(Of String)
            Dim ret As New HashSet(Of String)
            For Each oVK As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek
                If oVK.eState <> clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eKizart Then
                    For Each s As String In oVK.GetIgenybevettAlapertelmezettKSzolgok(xoKuldemenyEntity)
                        ret.Add(s)
                    Next
                End If
            Next
            Return ret
        End Function

        ''' <summary>
        ''' For imports (iImport above 0) NET candidates are excluded first. Then the special
        ''' service ids of valid candidates are collected: used ones except variant-type entries,
        ''' and selectable ones that pass the candidate's check. Ids in ListOfKszDijNelkul are
        ''' skipped, each id appears once, and the list keeps first-seen order.
        ''' </summary>
        Public Function ValaszthatoKulonszolgok(ByRef iImport As Integer) As List(Of String)
            Dim oReturn As New List(Of String)
            If iImport > 0 Then
                AlapszolgKizar("A_176_NET")
            End If
            For Each oKsK As clsDALVORIXVarazsoltKuldemeny In moKuldemenyek
                If oKsK.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes Then
                    For Each oKSzolg As clsIgKulonSzolg In oKsK.oKuldemeny.IgenybevettKSzolgok.Values()
                        If oKSzolg.eIgTipus <> clsIgKulonSzolg.EKSzIgTipus.itValtozat AndAlso Not oReturn.Contains(oKSzolg.KulonSzolg.sKSzolgId) AndAlso Not clsPBFGlobal.ListOfKszDijNelkul.Contains(oKSzolg.KulonSzolg.sKSzolgId) Then oReturn.Add(oKSzolg.KulonSzolg.sKSzolgId)
                    Next
                    For Each oKSzolg As clsKulonszolg In oKsK.oKuldemeny.ValaszthatoKSzolgok.Values()
                        If Not oReturn.Contains(oKSzolg.sKSzolgId) AndAlso oKsK.oKuldemeny.ValaszthatoKulonszolgEllenorzes(oKSzolg) AndAlso Not clsPBFGlobal.ListOfKszDijNelkul.Contains(oKSzolg.sKSzolgId) Then oReturn.Add(oKSzolg.sKSzolgId)
                    Next
                End If
            Next
            Return oReturn
        End Function

        ''' <summary>
        ''' Without a shipment the item counts as leader.
        ''' </summary>
        Function isVezer(ByVal xoBase As clsDALVORIXBase) As Boolean Implements IMPLSzallitmany.isVezer
            If moSzallitmany Is Nothing Then
                Return True
            Else
                Return moSzallitmany.isVezer(getTempBase(xoBase))
            End If
        End Function

        ''' <summary>
        ''' Without a shipment the piece-based fee applies.
        ''' </summary>
        ReadOnly Property bDarabDij(ByVal xoBase As clsDALVORIXBase) As Boolean Implements IMPLSzallitmany.bDarabDij
            Get
                If moSzallitmany Is Nothing Then
                    Return True
                Else
                    Return moSzallitmany.bDarabDij(getTempBase(xoBase))
                End If
            End Get
        End Property

        Public ReadOnly Property bDarabDijParameterAlapjan() As Boolean Implements IMPLSzallitmany.bDarabDijParameterAlapjan
            Get
                ' ha feladojegyzéken van megadva hogy Darab/Szállítmány alapján kell az árat megállapítani 
                ' ünnepi, vagy jeles napon feladásnál (Válasz pótdíjas esetekben)
                If moJegyzek IsNot Nothing AndAlso moJegyzek.oFeladoJegyzekEntity IsNot Nothing AndAlso _
                        Not String.IsNullOrEmpty(moJegyzek.oFeladoJegyzekEntity.Dijszamitas) AndAlso _
                        moJegyzek.oFeladoJegyzekEntity.Dijszamitas = "1" Then
                    Return True
                End If
                ' Any other value, an empty value, or a missing jegyzek or feladó entity gives
                ' False.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Without a shipment this answers True.
        ''' </summary>
        Function VezerVagyokCsakRaklaposVanRajtamKivul(ByVal xoBase As clsDALVORIXBase) As Boolean Implements IMPLSzallitmany.VezerVagyokCsakRaklaposVanRajtamKivul
            If moSzallitmany Is Nothing Then
                Return True
            Else
                Return moSzallitmany.VezerVagyokCsakRaklaposVanRajtamKivul(getTempBase(xoBase))
            End If
        End Function

        Public Function isFNKEnabled() As Boolean
            Return clsPBFGlobal.CheckFNKEnabled()
        End Function

        ''' <summary>
        ''' Passes the edited item's fixed-day delivery date as "yyyy.MM.dd" when it has one. A new
        ''' item, or a date left at its default value, passes an empty string.
        ''' </summary>
        Public Function FNKLista(ByVal dFeladas As DateTime) As List(Of String)
            Dim kezb As String = ""
            If Not moBaseToModify Is Nothing AndAlso moBaseToModify.dtFixNapiKezbesites <> Nothing Then
                kezb = moBaseToModify.dtFixNapiKezbesites.ToString("yyyy.MM.dd")
            End If
            Return clsPBFGlobal.FNKLista(dFeladas, kezb)
        End Function

        Public Function IDALista(ByVal sIrsz As String) As List(Of String)
            Return clsPBFGlobal.IDALista(sIrsz)
        End Function

        Public Function HulladekLista() As Dictionary(Of String, String)
            Return clsPBFGlobal.HULLista()
        End Function

        Public ReadOnly Property UVFizmod As String Implements IMPLSzallitmany.UVFizmod
            Get
                Return moJegyzek.UVFizmod()
            End Get
        End Property

        ''' <summary>
        ''' This class always requires the address label to be printed.
        ''' </summary>
        Function CimiratNyomtatasSzukseges() As Boolean Implements IMPLSzallitmany.CimiratNyomtatasSzukseges
            Return True
        End Function

        ''' <summary>
        ''' Returns Nothing until a shipment is set.
        ''' </summary>
        ReadOnly Property oCimadat() As clsSzallitmanyCimadat Implements IMPLSzallitmany.oCimadat
            Get
                If moSzallitmany Is Nothing Then
                    Return Nothing
                Else
                    Return moSzallitmany.oCimadat
                End If
            End Get
        End Property

    End Class
End Namespace
