' Groups the items that one sender sends to one address on a dispatch list into a shipment, and
' keeps their extra services and fees consistent. AddKuldemeny and RemoveKuldemeny change the item
' list, clear the cached leader and, by default, call KulonszolgRendezes. That method aligns every
' other item with the leader chosen by getVezer, then reruns the fee calculations and iterates the
' cash-on-delivery amounts until they settle. The aggregate properties total weight, fee, count
' and pallet count as if a given new item stood in place of xoBase. The UpdateSzallitmany
' overloads write the address and items into SzallitmanyEntity, and CimiratNyomtatasSzukseges
' compares that entity with the current state.
Option Strict Off
Imports Cimiratkitolto.Model
Namespace DralaTo
''' <summary>
''' feladási jegyzéken egy feladó által egy címre feladott küldemények egy szállítmányt alkotnak.
''' Ennek a használatát szabályozza az ajánlati feltételek (szerződés) által szabályozott módon.
''' Jelen esetben a Posta-féle:113-2013. szerződése(!) lett beépítve és alkalmazva.
''' </summary>
''' <remarks>
''' jegyzek->cimadat->szallitmany->kuldemeny
''' </remarks>
Public Class clsDALVORIXSzallitmany
    Implements DralaTo.IMPLSzallitmany
    ''' <summary>
    ''' The owning list; supplies the next shipment sequence number, the agreement, the
    ''' cash-on-delivery payment mode and the fee calculation mode.
    ''' </summary>
    Private moJegyzek As clsDALVORIXJegyzek
    Private moCimadat As clsSzallitmanyCimadat
    ''' <summary>
    ''' Items in insertion order; getVezer and UpdateSzallitmany sort by EntityId themselves, so
    ''' this order only matters for getFirstKuldemeny and the First call in KulonszolgRendezes.
    ''' </summary>
    Private moKuldemenyek As New Generic.List(Of clsDALVORIXBase)
    Private moEntity As SzallitmanyEntity
    ''' <summary>
    ''' Stays 0 while the shipment has one item; AddKuldemeny fetches a number from the list when
    ''' the second item arrives and never clears it afterwards.
    ''' </summary>
    Private mSzallitmanySorszam As Integer
    ''' <summary>
    ''' Recomputed at the end of a successful KulonszolgRendezes as whether any business parcel item
    ''' reported IsExtraIgenybeveve.
    ''' </summary>
    Private mbExtraSzallitmany As Boolean
    ''' <summary>
    ''' Overwritten for each item in the fee loop of KulonszolgRendezes, so it ends up holding the
    ''' last item's bSzallitmanyKezelt.
    ''' </summary>
    Private mbEgyutKezbesites As Boolean

    ''' <summary>
    ''' Result of the last getVezer call, valid only for the argument stored in xoBaseCache; every
    ''' add and remove clears both fields.
    ''' </summary>
    Private moVezerCache As clsDALVORIXBase
    Private xoBaseCache As clsDALVORIXBase
    ''' <summary>
    ''' Only set from outside through VoltTorles; CimiratNyomtatasSzukseges treats it as a reason to
    ''' reprint when shipment handling is on.
    ''' </summary>
    Private bVoltTorles As Boolean
    Public ReadOnly Property bSzallitmanyEgyutesKezbesitese As Boolean
        Get
            Return mbEgyutKezbesites
        End Get
    End Property
    Public ReadOnly Property bExtraKezeltSzallitmany As Boolean
        Get
            Return mbExtraSzallitmany
        End Get
    End Property

    Public ReadOnly Property oKuldemenyek As List(Of clsDALVORIXBase)
        Get
            Return moKuldemenyek
        End Get
    End Property

    Public Property VoltTorles As Boolean
        Get
            Return bVoltTorles
        End Get
        Set(value As Boolean)
            bVoltTorles = value
        End Set
    End Property

    Public Property SzallitmanySorszam As Integer Implements DralaTo.IMPLSzallitmany.SzallitmanySorszam
        Get
            Return mSzallitmanySorszam
        End Get
        Set(value As Integer)
            mSzallitmanySorszam = value
        End Set
    End Property

    ''' <summary>
    ''' Unlinks xoMarNemApa as an inverse parent: each item pointing to it loses the link, and for
    ''' each such item the K_CSE service is removed from xoMarNemApa itself, not from the item, if
    ''' it still has one.
    ''' </summary>
    Friend Sub ClearKapcsolodoInverz(xoMarNemApa As clsDALVORIXBase)
        For Each oKuld As clsDALVORIXBase In moKuldemenyek
            If oKuld.oInverzKapcsolodoKuldemenye IsNot Nothing Then
                If oKuld.oInverzKapcsolodoKuldemenye.Equals(xoMarNemApa) Then
                    oKuld.oInverzKapcsolodoKuldemenye = Nothing
                    If xoMarNemApa("K_CSE") IsNot Nothing Then
                        xoMarNemApa.EltavolitKSzolgot(xoMarNemApa("K_CSE").KulonSzolg)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Judged by the first inserted item only: the shipment is inverse when that item is inverse or
    ''' carries K_CSE or K_CSA. An empty shipment is never inverse. Or does not short-circuit, so
    ''' all three checks run.
    ''' </summary>
    Public Function isInverz() As Boolean
        If moKuldemenyek.Count > 0 Then
            Return ((Me.getFirstKuldemeny.isInverz() Or Me.getFirstKuldemeny.listKulonszolgaltatasok.Contains("K_CSE") Or Me.getFirstKuldemeny.listKulonszolgaltatasok.Contains("K_CSA")))
        Else
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the shipment has no items.
    ''' </summary>
    Public ReadOnly Property getFirstKuldemeny As clsDALVORIXBase
        Get
            Return (moKuldemenyek.FirstOrDefault)
        End Get
    End Property

    Public Property Entity As SzallitmanyEntity
        Set(value As SzallitmanyEntity)
            moEntity = value
        End Set
        Get
            Return moEntity
        End Get
    End Property

    Public ReadOnly Property oCimadat As clsSzallitmanyCimadat Implements DralaTo.IMPLSzallitmany.oCimadat
        Get
            Return moCimadat
        End Get
    End Property

    ''' <summary>
    ''' Only swaps the address object; the entity fields follow on the next UpdateSzallitmany call.
    ''' </summary>
    Public Sub UpdateCimadat(xoCimadat As clsSzallitmanyCimadat)
        moCimadat = xoCimadat
    End Sub

    ''' <summary>
    ''' A new shipment has no items, sequence number 0 and an empty leader cache.
    ''' </summary>
    Public Sub New(xoJegyzek As clsDALVORIXJegyzek, xoCimadat As clsSzallitmanyCimadat)
        moCimadat = xoCimadat
        moJegyzek = xoJegyzek
        mSzallitmanySorszam = 0

        moVezerCache = Nothing
        xoBaseCache = Nothing
    End Sub

    ''' <summary>
    ''' Returns the last error message from the cash-on-delivery loop, or an empty string. Alignment
    ''' with the leader only runs with two or more items, but the fee pass always runs.
    ''' </summary>
    Public Function KulonszolgRendezes() As String
        Dim sReturn As String = String.Empty

        If Me.moKuldemenyek.Count > 1 Then
            ' The leader is chosen with the first inserted item as argument, so the cache is keyed
            ' to that item.
            Dim oVezer As clsDALVORIXBase = Me.getVezer(moKuldemenyek.First())
            For Each oKuld As clsDALVORIXBase In moKuldemenyek
                If Not oKuld.Equals(oVezer) Then
                    ' Storage time follows the leader unless the leader's delivery place is "RA".
                    If Not oVezer.KezbesitesHelye = "RA" AndAlso Not oVezer.OrzIdo = oKuld.OrzIdo Then
                        oKuld.SetOrzido(oVezer.OrzIdo)
                    End If
                    ' The item's own services flagged "S" stay only if the leader also has them;
                    ' those flagged "0" are always removed from non-leader items, and other flags
                    ' are left alone.
                    For Each oKuldSzolg As clsIgKulonSzolg In oKuld.IgenybevettKSzolgok.Values
                        If (oKuldSzolg.KulonSzolg.sCimDijKisero = "S") Then
                            If Not oVezer.IgenybevettKSzolgok.Eleme(oKuldSzolg.KulonSzolg.sKSzolgId) Then
                                CType(oKuld, clsKuldemeny).KulonszolgTorol(oKuldSzolg.KulonSzolg, "EUVOROKLES")
                            End If
                        ElseIf (oKuldSzolg.KulonSzolg.sCimDijKisero = "0") Then
                            CType(oKuld, clsKuldemeny).KulonszolgTorol(oKuldSzolg.KulonSzolg, "EUVOROKLES")
                        End If
                    Next
                    ' When the leader uses K_BER, the item's K_UVT loses its fee-increased
                    ' cash-on-delivery flag.
                    If oKuld.bFizdijjalNoveltUV AndAlso oVezer.K_BER_Igenybeveve Then
                        CType(oKuld.Item("K_UVT"), clsKSzUVT).bFizdijjalNoveltUV = False
                    End If

                    ' Every leader service flagged "S" is added to the item when missing. The
                    ' K_IDA time window and the K_FNK fixed delivery day are copied from the
                    ' leader even when the item already had them.
                    For Each oKSzolg As clsIgKulonSzolg In oVezer.IgenybevettKSzolgok.Values
                        If (oKSzolg.KulonSzolg.sCimDijKisero = "S") Then
                            If Not oKuld.IgenybevettKSzolgok.Eleme(oKSzolg.KulonSzolg.sKSzolgId) Then
                                oKuld.UjKulonszolg(oKSzolg.KulonSzolg, "EUVOROKLES")
                            End If
                            If oKSzolg.KulonSzolg.sKSzolgId = "K_IDA" Then
                                CType(oKuld.IgenybevettKSzolgok.Item("K_IDA"), clsKSzIda).SetIdoAblak(oVezer.sIdoablak)
                            End If
                            If oKSzolg.KulonSzolg.sKSzolgId = "K_FNK" Then
                                CType(oKuld.IgenybevettKSzolgok.Item("K_FNK"), clsKSzFNK).SetKezbesitesNapja(oVezer.dtFixNapiKezbesites)
                            End If
                        End If
                    Next
                End If
            Next
        End If
        '''' meghivjuk a dijszamitast.
        Try
            ' Fee pass over every item, the leader and single-item shipments included; the extra
            ' flag is OR-ed over the business parcel items only.
            Dim bLocExtraSzallitmany As Boolean = False
            For Each oKuld In moKuldemenyek
                oKuld.AlapdijSzamitas()
                oKuld.KulondijSzamitas()
                CType(oKuld, clsKuldemeny).FizdijSzamitas(False)
                If TypeOf oKuld Is clsUzletiCsomag Then
                    bLocExtraSzallitmany = bLocExtraSzallitmany Or CType(oKuld, clsUzletiCsomag).IsExtraIgenybeveve
                End If
                ''''egyutes kezbesites is
                mbEgyutKezbesites = oKuld.bSzallitmanyKezelt
            Next
            ' For a K_UVT that adds the payable fee to the cash-on-delivery amount, each value
            ' depends on the other. So the amount is set from dSzallitasiDij(item, item) and the
            ' fees are recalculated until the payable fee stops changing. Example: fee 1000 sets
            ' the amount, fee becomes 1020, the amount is set again, fee stays 1020, loop ends.
            For Each oKuld In moKuldemenyek
                Dim oUTV As clsKSzUVT = oKuld.Item("K_UVT")
                If oUTV IsNot Nothing AndAlso oUTV.bFizdijjalNoveltUV Then
                    Dim dPrevFizdij As Decimal = 0
                    Dim sLocError As String = ""
                    Try
                        Do
                            dPrevFizdij = oKuld.FizDij_
                            sLocError = oUTV.SetOsszeg(Me.dSzallitasiDij(oKuld, oKuld), False)
                            oKuld.KulondijSzamitas()
                            CType(oKuld, clsKuldemeny).FizdijSzamitas(False)
                        Loop While dPrevFizdij <> oKuld.FizDij_
                    Catch ex As Exception
                        ' An exception inside the loop with no message from SetOsszeg yields
                        ' resource string 80. A later item's error overwrites an earlier one in
                        ' sReturn.
                        If sLocError = "" Then
                            sLocError = clsResManager.GetString(80)
                        End If
                    End Try
                    If Not String.IsNullOrEmpty(sLocError) Then
                        sReturn = sLocError
                    End If
                End If
            Next
            ' Reached only when the whole pass succeeds; the outer Catch swallows any exception,
            ' keeping the previous extra flag and whatever sReturn held.
            mbExtraSzallitmany = bLocExtraSzallitmany
        Catch ex As Exception

        End Try
        Return sReturn
    End Function

    Public Function AddKuldemeny(xoKuldemeny As clsDALVORIXBase, Optional bKulonszolgRendezes As Boolean = True) As String
        ' Clearing the cache before the list changes forces getVezer to recompute.
        moVezerCache = Nothing
        xoBaseCache = Nothing
        Dim sReturn As String = String.Empty
        ' Once the shipment holds an item, an item with base service "A_176_NET" is not added. The
        ' method returns an empty string without setting its back-reference or rerunning the
        ' rearrangement.
        If moKuldemenyek.Count > 0 AndAlso xoKuldemeny.AlapSzolg.sSzolgId = "A_176_NET" Then
            ''ide nem kerulhet nyugtas levelcsomag, ha csak egy db van, nincs kozvetlen kizarasban
            ''de ha mar ketto van akkor megtiltom!
        Else
            moKuldemenyek.Add(xoKuldemeny)
            ' Back-reference used by the item, for example by getNemInverzKuldemeny through
            ' oKuld.oSzallitmany.
            xoKuldemeny.oSzallitmany = Me
            ' The sequence number is assigned once, when the shipment first becomes multi-item.
            If Me.moKuldemenyek.Count > 1 Then
                If Me.SzallitmanySorszam < 1 Then
                    Me.SzallitmanySorszam = moJegyzek.NextSzallitmanySorszam()
                End If
            End If
            ' Passing False skips the rearrangement and fee recalculation, leaving them for a
            ' later KulonszolgRendezes call.
            If bKulonszolgRendezes Then
                sReturn = KulonszolgRendezes()
            End If
        End If
        Return sReturn
    End Function
    ''' <summary>
    ''' Hands the fee-increased cash-on-delivery role to the first remaining item with a positive
    ''' cash-on-delivery amount, using the removed item's percentage. Nothing happens when no item
    ''' qualifies.
    ''' </summary>
    Private Sub UjFizDijjalNoveltKivalasztasa(xEUtDijSzazalek As Integer)
        Dim oLocFirst As clsDALVORIXBase = moKuldemenyek.FirstOrDefault(Function(x) x.dUVOsszeg > 0)
        If oLocFirst Is Nothing = False Then
            oLocFirst.SetFizDijjalNoveltUV(True, xEUtDijSzazalek)
        End If
    End Sub

    ''' <summary>
    ''' An item not in the list is ignored, but the rearrangement still runs if requested; its error
    ''' message is discarded here.
    ''' </summary>
    Public Sub RemoveKuldemeny(xoToRemove As clsDALVORIXBase, Optional bKulonszolgRendezes As Boolean = True, Optional bUjFizDijjalNoveltKivalasztasa As Boolean = False)
        moVezerCache = Nothing
        xoBaseCache = Nothing
        If moKuldemenyek.Contains(xoToRemove) Then
            moKuldemenyek.Remove(xoToRemove)
            If xoToRemove.bFizdijjalNoveltUV Then
                If bUjFizDijjalNoveltKivalasztasa Then
                    UjFizDijjalNoveltKivalasztasa(xoToRemove.iEUtDijSzazalek)
                End If
            End If
        End If
        If bKulonszolgRendezes Then
            KulonszolgRendezes()
        End If
    End Sub

    ''' <summary>
    ''' Matches by entity equality and skips items without an entity. On a hit it restores the
    ''' back-reference and reapplies the list's agreement data before returning the item.
    ''' </summary>
    Public Function getKuldemeny(xoKuldE As Cimiratkitolto.Model.KuldemenyEntity) As clsDALVORIXBase
        For Each oKuld As clsDALVORIXBase In moKuldemenyek
            If oKuld.Entity IsNot Nothing AndAlso oKuld.Entity.Equals(xoKuldE) Then
                oKuld.oSzallitmany = Me
                oKuld.SetMegallapodasFuggoAdatok(moJegyzek.oMegallapodas)
                Return (oKuld)
            End If
        Next
        Return (Nothing)
    End Function
    ''' <summary>
    ''' Returns the first non-inverse item with this Ragszam; it reads Entity without a check, so
    ''' every item needs one.
    ''' </summary>
    Public Function getNemInverzKuldemeny(iRagszam As Long) As clsDALVORIXBase
        For Each oKuld As clsDALVORIXBase In moKuldemenyek
            If oKuld.Entity.Ragszam = iRagszam AndAlso Not oKuld.isInverz Then
                Return (oKuld)
            End If
        Next
        Return (Nothing)
    End Function
    ''' <summary>
    ''' Returns the first item that is neither inverse nor an inverse parent, whose own shipment
    ''' address matches through Equals2 and whose fee type is not "CIMKIS". Returns Nothing when
    ''' none matches.
    ''' </summary>
    Public Function getNemInverzKuldemeny(oCimadat As clsSzallitmanyCimadat) As clsDALVORIXBase
        For Each oKuld As clsDALVORIXBase In moKuldemenyek
            If Not oKuld.isInverz AndAlso Not oKuld.bInverzApa Then
                If oKuld.oSzallitmany.oCimadat.Equals2(oCimadat, oKuld) Then
                    If oKuld.getDijTipus <> "CIMKIS" Then
                        Return (oKuld)
                    End If
                End If
            End If
        Next
        Return (Nothing)
    End Function
    ''' <summary>
    ''' With an empty shipment getVezer returns the argument itself, so any item counts as leader
    ''' then.
    ''' </summary>
    Public Function isVezer(ByVal xoBase As clsDALVORIXBase) As Boolean Implements DralaTo.IMPLSzallitmany.isVezer
        If getVezer(xoBase).Equals(xoBase) Then
            Return (True)
        Else
            Return (False)
        End If
    End Function
    ''' <summary>
    ''' With no items the argument is its own leader. The cache is dropped whenever the argument
    ''' differs from the previous call, including changes to or from Nothing, because the result can
    ''' be the argument itself.
    ''' </summary>
    Public Function getVezer(ByVal xoBase As clsDALVORIXBase) As clsDALVORIXBase Implements DralaTo.IMPLSzallitmany.getVezer
        If moKuldemenyek.Count = 0 Then
            Return xoBase
        Else
            If xoBase Is Nothing AndAlso xoBaseCache IsNot Nothing Then
                moVezerCache = Nothing
            ElseIf xoBase IsNot Nothing AndAlso xoBaseCache Is Nothing Then
                moVezerCache = Nothing
            ElseIf xoBase IsNot Nothing AndAlso xoBaseCache IsNot Nothing Then
                If Not xoBase.Equals(xoBaseCache) Then
                    moVezerCache = Nothing
                End If
            End If
            xoBaseCache = xoBase
            If moVezerCache IsNot Nothing Then
                Return moVezerCache
            End If
            Dim oLocFirst As clsDALVORIXBase
            ' Items sorted by EntityId; if the lowest is not "RA", it leads. Otherwise the lowest
            ' non-"RA" item leads. If every item is "RA" and the argument is not, the argument
            ' leads even when it is not in the list. Example: ids 5(RA) and 9 give 9; ids 5(RA)
            ' and 7(RA) with a non-RA argument give the argument.
            Dim oOrdered = From x In moKuldemenyek
                               Order By x.EntityId Ascending
            oLocFirst = oOrdered.First()
            If oLocFirst.sKezbesitesHelye <> "RA" Then
                moVezerCache = oLocFirst
                Return (oLocFirst)
            Else
                ''ha van nem RA kuldemeny, akkor az lesz a vezer, egyebkent marad az elso.
                Dim oNemPureRa = From x In oOrdered Where x.sKezbesitesHelye <> "RA"
                Dim oVezer = oNemPureRa.FirstOrDefault
                oLocFirst = If(oVezer, oLocFirst)
                If oLocFirst.sKezbesitesHelye = "RA" AndAlso xoBase IsNot Nothing AndAlso xoBase.sKezbesitesHelye <> "RA" Then
                    moVezerCache = xoBase
                    Return xoBase
                Else
                    moVezerCache = oLocFirst
                    Return (oLocFirst)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' az összes valódi raklap darabszámát adja... - az xoBase-nek jelen allapot szerint KELL, hogy RA legyen!
    ''' </summary>
    Public ReadOnly Property iOsszesitettRaklapDarabszam(ByVal xoBase As clsDALVORIXBase, ByVal xoNewBase As clsDALVORIXBase) As Int64 Implements DralaTo.IMPLSzallitmany.iOsszesitettRaklapDarabszam
        Get
            ' Counts "RA" items as if xoNewBase replaced xoBase. Example: items A(RA), B(RA) and
            ' C, with xoBase A and xoNewBase RA, give 1 for xoNewBase plus 1 for B, so 2.
            Dim iReturn As Int64 = 0


            If xoNewBase.sKezbesitesHelye = "RA" Then
                iReturn += 1
            End If
            For Each oKuld As clsDALVORIXBase In moKuldemenyek
                If Not oKuld.Equals(xoBase) Then
                    If oKuld.sKezbesitesHelye = "RA" Then
                        iReturn = iReturn + 1
                    End If
                End If
            Next
            Return iReturn
        End Get
    End Property

    ''' <summary>
    ''' a szallitmany sulya a raklapos (RA) kuldemenyek nelkul.
    ''' </summary>
    Public ReadOnly Property dSzallitmanySuly(ByVal xoBase As clsDALVORIXBase) As Decimal Implements DralaTo.IMPLSzallitmany.dSzallitmanySuly
        Get
            ' Counts xoBase once whether or not it is in the list; the loop skips it to avoid a
            ' double count. Only items whose delivery place is not "RA" add weight.
            dSzallitmanySuly = 0
            If xoBase.sKezbesitesHelye <> "RA" Then
                dSzallitmanySuly = xoBase.Suly
            End If
            For Each oKuld As clsDALVORIXBase In moKuldemenyek
                If Not oKuld.Equals(xoBase) AndAlso (oKuld.sKezbesitesHelye <> "RA") Then
                    dSzallitmanySuly += oKuld.Suly
                End If
            Next
            Return (dSzallitmanySuly)
        End Get
    End Property

    ''' <summary>
    ''' Az összesített fizetendő díj.
    ''' </summary>
    Public ReadOnly Property dSzallitmanyDij(ByVal xoBase As clsDALVORIXBase) As Decimal Implements DralaTo.IMPLSzallitmany.dSzallitmanyDij
        Get
            ' Sums the payable fee of xoBase and every other item, with no "RA" exclusion.
            dSzallitmanyDij = 0
            dSzallitmanyDij = xoBase.FizDij_
            For Each oKuld As clsDALVORIXBase In moKuldemenyek
                If Not oKuld.Equals(xoBase) Then
                    dSzallitmanyDij += oKuld.FizDij_
                End If
            Next
            Return (dSzallitmanyDij)
        End Get
    End Property

    ''' <summary>
    ''' az xoBase a kivánt paraméterekkel 
    ''' </summary>
    Public ReadOnly Property dSzallitmanyOsszEUtDij(ByVal xoBase As clsDALVORIXBase, ByVal xoNewBase As clsDALVORIXBase) As Decimal Implements DralaTo.IMPLSzallitmany.dSzallitmanyOsszEUtDij
        Get
            ' Zero unless xoNewBase adds the payable fee to the cash-on-delivery amount. Otherwise
            ' every item, xoNewBase included, is charged at xoNewBase's percentage, with xoBase
            ' left out of the loop.
            Dim dLocRes As Decimal = 0
            If xoNewBase.bFizdijjalNoveltUV = False Then
                Return (0)
            End If
            Dim dSzazalek = xoNewBase.iEUtDijSzazalek
            dLocRes = xoNewBase.dEUtDijSzamitas(dSzazalek)
            For Each oKuld As clsDALVORIXBase In moKuldemenyek
                If Not oKuld.Equals(xoBase) Then
                    dLocRes += oKuld.dEUtDijSzamitas(dSzazalek)
                End If
            Next
            Return (dLocRes)
        End Get
    End Property


    ''' <summary>
    ''' Adds the item's payable fee and its dEUtDijSzamitas at the given percentage, plus its
    ''' original cash-on-delivery amount when it is fee-increased. Returns 1 in that case so callers
    ''' can count such items.
    ''' </summary>
    Private Function AddHozzaASzallitasiDijat(ByVal xoBase As clsDALVORIXBase, xEUtDijSzazalek As Double, ByRef dSzallitasiDijResult As Decimal) As Integer
        dSzallitasiDijResult += xoBase.FizDij_ + xoBase.dEUtDijSzamitas(xEUtDijSzazalek)
        If xoBase.bFizdijjalNoveltUV Then
            dSzallitasiDijResult += xoBase.dEredetiUVOsszeg
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' van-e az xoBase-en kivul fizdijjal novelt utanvetes kuldemeny a szallitmanyban.
    ''' </summary>
    Public ReadOnly Property bVanFizDijjalNoveltASzallitmanyban(ByVal xoBase As clsDALVORIXBase) As Boolean
        Get
            ' Ignores xoBase and stops at the first other fee-increased item.
            For Each oKuld As clsDALVORIXBase In moKuldemenyek
                If Not oKuld.Equals(xoBase) Then
                    If oKuld.bFizdijjalNoveltUV Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Total that a fee-increased cash-on-delivery amount must cover: xoNewBase plus every item
    ''' except xoBase, all at xoNewBase's percentage. It is zero when xoNewBase is not
    ''' fee-increased. KulonszolgRendezes passes the same item twice so it counts once.
    ''' </summary>
    Public ReadOnly Property dSzallitasiDij(ByVal xoBase As clsDALVORIXBase, ByVal xoNewBase As clsDALVORIXBase) As Decimal Implements DralaTo.IMPLSzallitmany.dSzallitasiDij
        Get
            Dim dLocRes As Decimal = 0
            If Not xoNewBase.bFizdijjalNoveltUV Then
                Return (0)
            End If
            Dim iDBUVT As Integer = 0
            Dim dSzazalek = xoNewBase.iEUtDijSzazalek
            iDBUVT += AddHozzaASzallitasiDijat(xoNewBase, dSzazalek, dLocRes)

            For Each oKuld As clsDALVORIXBase In moKuldemenyek
                If Not oKuld.Equals(xoBase) Then
                    iDBUVT += AddHozzaASzallitasiDijat(oKuld, dSzazalek, dLocRes)
                End If
            Next
            If iDBUVT > 0 Then
                Return (dLocRes)
            Else
                Return (0)
            End If
        End Get
    End Property
    Public ReadOnly Property bDarabDijParameterAlapjan As Boolean Implements DralaTo.IMPLSzallitmany.bDarabDijParameterAlapjan
        Get
            ' True only when the list's sender entity has Dijszamitas "1"; a missing list or
            ' entity gives False.
            If (Me.moJegyzek IsNot Nothing) AndAlso (Me.moJegyzek.oFeladoJegyzekEntity IsNot Nothing) Then
                If Not String.IsNullOrEmpty(Me.moJegyzek.oFeladoJegyzekEntity.Dijszamitas) AndAlso Me.moJegyzek.oFeladoJegyzekEntity.Dijszamitas = "1" Then
                    Return (True)
                Else
                    Return (False)
                End If
            Else
                Return (False)
            End If
        End Get
    End Property
    Public ReadOnly Property bDarabDij(ByVal xoBase As clsDALVORIXBase) As Boolean Implements DralaTo.IMPLSzallitmany.bDarabDij
        Get
            ' True when the shipment is empty or holds no item other than xoBase.
            If moKuldemenyek.Count = 0 Then
                Return (True)
            End If
            For Each oKuld As clsDALVORIXBase In moKuldemenyek
                If Not oKuld.Equals(xoBase) Then
                    Return (False)
                End If
            Next
            Return (True)
        End Get
    End Property

    Public ReadOnly Property dSzallitmanyDarab(ByVal xoBase As clsDALVORIXBase) As Int64 Implements DralaTo.IMPLSzallitmany.dSzallitmanyDarab
        Get
            ' Count as if xoBase were in the shipment: one more when it is not yet a member, the
            ' plain count for Nothing.
            If xoBase Is Nothing Then
                Return (moKuldemenyek.Count)
            Else
                If moKuldemenyek.Contains(xoBase) Then
                    Return (moKuldemenyek.Count)
                Else
                    Return (moKuldemenyek.Count + 1)
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property dSzallitmanyDarab_UVSZ(ByVal xoBase As clsDALVORIXBase) As Int64 Implements DralaTo.IMPLSzallitmany.dSzallitmanyDarab_UVSZ
        Get
            ' Counts fee-increased items, plus xoBase when it is not a member and is flagged;
            ' xoBase is dereferenced in that case, so it must not be Nothing.
            Dim iReturn = 0
            For Each oKuld In moKuldemenyek
                If oKuld.bFizdijjalNoveltUV Then
                    iReturn += 1
                End If
            Next
            If Not moKuldemenyek.Contains(xoBase) Then
                If xoBase.bFizdijjalNoveltUV Then
                    iReturn += 1
                End If
            End If
            Return (iReturn)
        End Get
    End Property
    ''' <summary>
    ''' Egyes szamitasok (darabszam) kihagyasat vezetem, ha egyedul van, vagy valaki mas csak raklap.
    ''' </summary>
    Public Function VezerVagyokCsakRaklaposVanRajtamKivul(ByVal xoBase As clsDALVORIXBase) As Boolean Implements DralaTo.IMPLSzallitmany.VezerVagyokCsakRaklaposVanRajtamKivul
        ' False when empty; otherwise true only if every item other than xoBase is "RA", which
        ' includes xoBase being the sole item.
        If moKuldemenyek.Count = 0 Then
            Return (False)
        End If
        For Each oKuld As clsDALVORIXBase In moKuldemenyek
            If Not oKuld.Equals(xoBase) Then
                If oKuld.sKezbesitesHelye <> "RA" Then
                    Return (False)
                End If
            End If
        Next
        Return (True)
    End Function

    ''' <summary>
    ''' Sets the shipment-handling flag on every item; nothing is written to the entity here.
    ''' </summary>
    Public Sub UpdateSzallitmany(bSzallitmanyKezbesites As Boolean)
        For Each oKuld In Me.moKuldemenyek
            oKuld.bSzallitmanyKezelt = bSzallitmanyKezbesites
        Next
    End Sub
    ''' <summary>
    ''' Copies the address into the entity, taking FeladojegyzekId from the linked list entity, or 0
    ''' without one. Needs both moEntity and moCimadat.
    ''' </summary>
    Private Sub UpdateSzallitmany()
        With moEntity
            If moEntity.Feladojegyzek Is Nothing Then
                .FeladojegyzekId = 0
            Else
                .FeladojegyzekId = moEntity.Feladojegyzek.Id
            End If
            .SzallitmanySorszam = Me.SzallitmanySorszam
            .CimadatMegnevezes = moCimadat.sTelvoTiaNev
            .Hazszam = moCimadat.sHazszam
            .Iranyitoszam = moCimadat.sIrsz
            .Jelleg = moCimadat.sKozteruletJelleg
            .KezbHely = moCimadat.sKezbesitesHelye
            .KozteruletNev = moCimadat.sKozteruletNev
            .Telepules = moCimadat.sTelepules
            .Nev = moCimadat.sNev
        End With
    End Sub

    ''' <summary>
    ''' In the non-inverse pass it creates the entity if needed, copies the address and detaches
    ''' entities of items no longer in the shipment. Every pass then writes the items whose inverse
    ''' state matches bInverzek and returns the first error.
    ''' </summary>
    Public Function UpdateSzallitmany(xoFeladojegyzek As FeladojegyzekEntity, ByRef xoLock As ISorszamLock, bInverzek As Boolean) As String
        If Not bInverzek Then
            Dim olKuldEnt As New List(Of KuldemenyEntity)()
            If moEntity Is Nothing Then
                moEntity = New SzallitmanyEntity()
                ' A new entity is attached to the list entity only when the shipment has items.
                If Me.moKuldemenyek.Count > 0 Then
                    xoFeladojegyzek.Szallitmanyok.Add(moEntity)
                    moEntity.Feladojegyzek = xoFeladojegyzek
                    moEntity.FeladojegyzekId = xoFeladojegyzek.Id
                End If
            End If
            UpdateSzallitmany()
            ' Stale item entities are collected first and removed in a second loop, so the
            ' collection is not changed while it is enumerated.
            For Each kuldEnt As KuldemenyEntity In moEntity.Kuldemenyek
                If moKuldemenyek.Exists(Function(k) ((k.Entity IsNot Nothing) AndAlso (k.Entity.Equals(kuldEnt)))) = False Then
                    olKuldEnt.Add(kuldEnt)
                End If
            Next
            For Each KuldEnt2 As KuldemenyEntity In olKuldEnt
                moEntity.Kuldemenyek.Remove(KuldEnt2)
                ' Only clears the back-reference when it points to this shipment entity;
                ' SzallitmanyId is then set to -1.
                If moEntity.Equals(KuldEnt2.Szallitmany) Then
                    KuldEnt2.Szallitmany = Nothing
                    KuldEnt2.SzallitmanyId = -1
                End If
            Next
        End If
        ' Shipment handling is kept only when there are two or more items and at least one already
        ' has it.
        Dim bKellVaneVezer = If(moKuldemenyek.Count > 1, (moKuldemenyek.FirstOrDefault(Function(k) k.bSzallitmanyKezelt) IsNot Nothing), False)

        ' Negating EntityId makes this a descending order, the reverse of the order getVezer uses.
        Dim oOrdered = From x In moKuldemenyek
            Order By -1 * x.EntityId Ascending

        For Each oKuld As clsDALVORIXBase In oOrdered

            If oKuld.isInverz = bInverzek Then
                Dim sError As String = oKuld.UpdateEntity(moEntity, xoLock)
                If sError <> "" Then
                    Return sError
                End If

                ' Avoids adding the same item entity twice.
                If Not moEntity.Kuldemenyek.Contains(oKuld.Entity) Then
                    moEntity.Kuldemenyek.Add(oKuld.Entity)
                End If
            End If

            ' Applied to every item, including those skipped by the inverse filter in this pass.
            oKuld.bSzallitmanyKezelt = bKellVaneVezer
        Next



        Return ("")
    End Function

    Public ReadOnly Property UVFizmod As String Implements DralaTo.IMPLSzallitmany.UVFizmod
        Get
            ' Taken straight from the owning list.
            Return (moJegyzek.UVFizmod)
        End Get
    End Property

    ''' <summary>
    ''' A reprint is needed when there is no entity, it is unsaved (Id 0), the item counts differ,
    ''' or the list id or any address field differs from the entity.
    ''' </summary>
    Public Function CimiratNyomtatasSzukseges() As Boolean Implements DralaTo.IMPLSzallitmany.CimiratNyomtatasSzukseges
        If Me.moEntity Is Nothing Then
            Return (True)
        End If
        If moEntity.Id = 0 Then
            Return (True)
        End If
        If moEntity.Kuldemenyek.Count <> moKuldemenyek.Count Then
            Return (True)
        End If
        If moEntity.FeladojegyzekId <> moJegyzek.JegyzekId OrElse
            moEntity.CimadatMegnevezes <> moCimadat.sTelvoTiaNev OrElse
            moEntity.Hazszam <> moCimadat.sHazszam OrElse
            moEntity.Iranyitoszam <> moCimadat.sIrsz OrElse
            moEntity.Jelleg <> moCimadat.sKozteruletJelleg OrElse
            moEntity.KezbHely <> moCimadat.sKezbesitesHelye OrElse
            moEntity.KozteruletNev <> moCimadat.sKozteruletNev OrElse
            moEntity.Telepules <> moCimadat.sTelepules OrElse
            moEntity.Nev <> moCimadat.sNev Then
            Return (True)
        Else
            ' With matching data, a reprint is still needed when shipment handling is on and
            ' either a deletion was flagged or some item entity is unsaved; Or evaluates both
            ' sides.
            If moKuldemenyek.FirstOrDefault(Function(k) k.bSzallitmanyKezelt) IsNot Nothing AndAlso (bVoltTorles Or (Entity.Kuldemenyek.Where(Function(x) (x.Id = 0)).Count > 0)) Then
                Return True
            End If
        End If
        Return False
    End Function
End Class

End Namespace
