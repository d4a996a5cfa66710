' Wraps one shipment object, created for a variant id by clsPBFGlobal.gUjKuldemeny, and pushes a
' KuldemenyEntity's editable data into it. SetKuldemenyAdatok checks that data, adjusts the entity
' and the shipment's extra services (some following the consignment's leader item), and then
' recalculates the fees. Errors from the checks are raised through ThrowEx and caught once at the
' end of SetKuldemenyAdatok, where they become sErrorString and the eHibas state. SetUV and
' SetInverz can mark the item eKizart, which makes SetKuldemenyAdatok skip it. UpdateDijInEntity
' copies the computed fees back to the entity and is meant to run after SetKuldemenyAdatok.
Imports ClsStr1.POB
Imports Cimiratkitolto.Model
Imports System

Namespace DralaTo

''' <summary>
''' A közös értelmezési tartományba eső küldeményhez kapcsolódó sérthetetlen működési logikák egy része.
''' Az ebban szereplő, csak itt használt operációk csak a vb-ben hajthatók végre.
''' </summary>
Public Class clsDALVORIXVarazsoltKuldemeny

    ''' <summary>
    ''' Processing state of the wrapped shipment. eHibas is set only by the catch in
    ''' SetKuldemenyAdatok. eKizart makes SetKuldemenyAdatok return at once; only SetEngedelyez,
    ''' SetInverz or SetUV set it back to eHelyes.
    ''' </summary>
    Public Enum meDALVORIXVarazsoltKuldemenyStatusz
        eHelyes = 0
        eHibas = 1
        eKizart = 2
    End Enum

    ''' <summary>
    ''' Az ide tett fv-k olyanok, amelyek a változat fv-éhez tartoznak, de mivel csak itt hivatkozható bennük más osztály (ami DALVORIX-ben megvan), ezért csak itt vannak.
    ''' </summary>
    Public Sub New(ByVal xsValtozatId As String, ByVal sBizTipus As String)
        MyBase.New()
        moDALVORIXBase = Nothing
        sErrorString = ""
        ' Every later method works on this object. All of them except RemoveValasztottKSzolgok use
        ' it without a null check.
        moDALVORIXBase = clsPBFGlobal.gUjKuldemeny(xsValtozatId)
        With moDALVORIXBase
            ' Item returns Nothing when the new shipment lacks K_UVT, so the document type is
            ' stored only for shipments that already carry that service.
            Dim oKozMegKSz As clsKSzUVT = moDALVORIXBase.Item("K_UVT")
            If Not oKozMegKSz Is Nothing Then
                oKozMegKSz.SetBizTipus(sBizTipus)
            End If
        End With
        sErrorString = ""
        ' A new instance starts valid, so the first SetKuldemenyAdatok call runs in full unless
        ' SetKizart, SetUV or SetInverz excluded it before.
        meState = meDALVORIXVarazsoltKuldemenyStatusz.eHelyes
    End Sub

    Private meState As meDALVORIXVarazsoltKuldemenyStatusz
    Public ReadOnly Property eState() As meDALVORIXVarazsoltKuldemenyStatusz
        Get
            Return meState
        End Get
    End Property

    ''' <summary>
    ''' Assigned only in the constructor and never replaced afterwards.
    ''' </summary>
    Private moDALVORIXBase As clsDALVORIXBase = Nothing  '/// A Küldeményleírás-ból összeállított Küldemény

    ''' <summary>
    ''' Az KML-ből összeállított Küldemény
    ''' </summary>
    Public ReadOnly Property oKuldemeny() As clsDALVORIXBase
        Get
            Return moDALVORIXBase
        End Get
    End Property

    ''' <summary>
    ''' Cleared at the start of each SetKuldemenyAdatok call and set to the caught exception's
    ''' message. SetKuldemenyAdatok also returns it.
    ''' </summary>
    Public sErrorString As String = ""

    ''' <summary>
    ''' Eltünteti a választott kSzolgokat, az alapértelmezett kSzolgok maradnak –
    ''' így ezt normál esetben csak Variálás során szabad használni !!!
    ''' </summary>
    Public Sub RemoveValasztottKSzolgok()
        If (moDALVORIXBase IsNot Nothing) Then

            moDALVORIXBase.RemoveValasztottKSzolgok()
        End If
    End Sub

    ''' <summary>
    ''' Ez a küldemény GyüjtőKüldemény objektuma mellé tartozó Küldemény objektum kódlistájában beállított alapértelmezett KSzolgok közül azokat adja vissza, amelyeket a páhuzamosan eltárolt GyüjtőKüldemény objektum használ.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetIgenybevettAlapertelmezettKSzolgok(ByVal xoKuldemenyEntity As KuldemenyEntity) As List(Of String)
        ' Keeps the entity's services that are also default services, in the entity's order.
        ' Duplicates in the entity list stay duplicated. Example: entity list K_UVT, K_TER with
        ' only K_UVT among the defaults gives K_UVT.
        Dim CalculatedList As New List(Of String)()

        For Each Include As String In xoKuldemenyEntity.Kulonszolgaltatasok
            If moDALVORIXBase.AlapertKSzolgok.Eleme(Include) Then
                CalculatedList.Add(Include)
            End If
        Next

        Return CalculatedList
    End Function

    ''' <summary>
    ''' Setters on the shipment return an error string that is empty on success, so
    ''' ThrowEx(setter(...)) turns a non-empty result into an exception. With bSilent the message is
    ''' dropped entirely, not stored in sErrorString. Callers that pass False enforce the check even
    ''' in silent mode.
    ''' </summary>
    Private Sub ThrowEx(ByVal xsErrorString As String, Optional ByVal bSilent As Boolean = False)
        If (Not bSilent AndAlso Not String.IsNullOrEmpty(xsErrorString)) Then
            Throw New Exception(xsErrorString)
        End If
    End Sub

    ''' <summary>
    ''' Beállítja a changeable tulajdonságokat
    ''' </summary>
    ''' <param name="xoKuldemenyEntity">a küldemény</param>
    Public Function SetKuldemenyAdatok(ByRef xoKuldemenyEntity As KuldemenyEntity, ByVal xoFeladoJegyzekEntity As FeladojegyzekEntity, ByVal xoModified As clsDALVORIXBase, ByRef iImport As Long, Optional ByVal bSilent As Boolean = False) As String
        ' An excluded item returns "", the same value as a success. Callers must read eState to
        ' tell the two apart.
        If meState = meDALVORIXVarazsoltKuldemenyStatusz.eKizart Then
            Return ""
        End If

        ' Resetting here keeps an eHibas state from an earlier call from outliving a successful
        ' retry.
        meState = meDALVORIXVarazsoltKuldemenyStatusz.eHelyes
        sErrorString = ""

        Try
            ' K_BER cannot be combined with the fee-increased cash-on-delivery flag. The message
            ' is resource 30 formatted with the resource names of K_BER and K_UVSZ.
            If xoKuldemenyEntity.IsFizDijalNoveltUv AndAlso xoKuldemenyEntity.Kulonszolgaltatasok.Contains("K_BER") Then
                ThrowEx(String.Format(clsResManager.GetString(30), clsResManager.GetString("K_BER"), clsResManager.GetString("K_UVSZ")), bSilent)
            End If

            If Not String.IsNullOrEmpty(xoKuldemenyEntity.Ugyfeladat1) Then

                ' Each client data field is limited to 40 characters. This check throws even in
                ' silent mode. Example: a 41-character value fails, with " 1" or " 2" appended to
                ' the message.
                If xoKuldemenyEntity.Ugyfeladat1.Length > 40 Then
                    ThrowEx(clsResManager.GetString(30) + " 1", False)
                End If
            End If

            If Not String.IsNullOrEmpty(xoKuldemenyEntity.Ugyfeladat2) Then

                If xoKuldemenyEntity.Ugyfeladat2.Length > 40 Then
                    ThrowEx(clsResManager.GetString(30) + " 2", False)
                End If
            End If

            ' The relation is always set to "B", whatever the entity says.
            moDALVORIXBase.SetRelacio("B")

            moDALVORIXBase.GetCimzett().sTelefon = xoKuldemenyEntity.CimzettTelefon
            moDALVORIXBase.GetCimzett().sEmail = xoKuldemenyEntity.CimzettEmail
            moDALVORIXBase.GetCimzett().sPartnerKod = xoKuldemenyEntity.CimzettPartnerKod

            'EEloj tárolása
            moDALVORIXBase.GetCimzett().iEE = xoKuldemenyEntity.EEloj
            moDALVORIXBase.GetFelado().iEE = xoKuldemenyEntity.EErt

            moDALVORIXBase.sUgyfelAdat1 = xoKuldemenyEntity.Ugyfeladat1
            moDALVORIXBase.sUgyfelAdat2 = xoKuldemenyEntity.Ugyfeladat2
            moDALVORIXBase.sMegjegyzes = xoKuldemenyEntity.Megjegyzes
            moDALVORIXBase.EmailStatus = xoKuldemenyEntity.CimiratEmailStatusz
            moDALVORIXBase.bSzallitmanyKezelt = xoKuldemenyEntity.IsSzallitmanyKezelt

            'a fjkód adatok változása
            moDALVORIXBase.GetFelado().SetIranyitoszam(xoFeladoJegyzekEntity.FeladoIranyitoszam)
            moDALVORIXBase.GetFelado().sEmail = xoFeladoJegyzekEntity.FeladoEmail
            moDALVORIXBase.GetFelado().sTelefon = xoFeladoJegyzekEntity.FeladoTelefonszam


            '2021.01.05.
            moDALVORIXBase.RemoveValasztottKSzolgok()


            ' The result is ignored here. The same call is repeated with a check after the
            ' services and size have been rebuilt.
            moDALVORIXBase.SetSuly(xoKuldemenyEntity.Suly)

            'Csomagautomata vizsgálata (nem éri meg küldeménytípusonként karbantartani, hogy vajon oda ki lehet-e tenni (nem házhoz kérték))
            ThrowEx(moDALVORIXBase.SetKezbesitesHelye(xoKuldemenyEntity.KezbHely), bSilent)

            ThrowEx(moDALVORIXBase.CheckCsomagautomataCimzes(xoKuldemenyEntity.KezbHely), False)

            ' A storage time missing from the comma-separated allowed list is replaced in the
            ' entity by the first allowed entry. Example: allowed "5,10" and OrzIdo "7" gives "5".
            ' Split always yields at least one element, so FirstOrDefault does not return Nothing
            ' here.
            If Not moDALVORIXBase.ValaszthatoOrzIdok.Split(",").Contains(xoKuldemenyEntity.OrzIdo) Then
                xoKuldemenyEntity.OrzIdo = (oKuldemeny.ValaszthatoOrzIdok.Split(",").FirstOrDefault)
                moDALVORIXBase.SetOrzido(xoKuldemenyEntity.OrzIdo)
            End If

            ' The consignment's leader item. When getVezer returns Nothing, EnVagyokAVezer returns
            ' True, so the uses below that need OzliVezer are short-circuited away.
            Dim OzliVezer = moDALVORIXBase.oSzallitmany.getVezer(moDALVORIXBase)
            ' A non-leader item not delivered to "RA" takes the leader's storage time.
            If Not EnVagyokAVezer(xoModified) AndAlso xoKuldemenyEntity.KezbHely <> "RA" AndAlso OzliVezer.OrzIdo <> xoKuldemenyEntity.OrzIdo Then xoKuldemenyEntity.OrzIdo = OzliVezer.OrzIdo


            ' In import mode (iImport = 1) problems are corrected rather than rejected. iImport
            ' becomes 2 to tell the caller that the entity was changed.
            If (iImport = 1) Then
                If (Not oKuldemeny.ValaszthatoOrzIdok.Split(",").Contains(xoKuldemenyEntity.OrzIdo)) Then
                    xoKuldemenyEntity.OrzIdo = oKuldemeny.ValaszthatoOrzIdok.Split(",").FirstOrDefault
                    iImport = 2
                End If
                ' With the CIMKIS fee type, K_EFF and K_EFC are dropped from the entity and their
                ' channel value is zeroed. The automatic additions further down therefore do not
                ' put them back.
                If (xoKuldemenyEntity.Kulonszolgaltatasok.Contains("K_EFF") And moDALVORIXBase.getDijTipus.Equals("CIMKIS")) Then
                    If (xoKuldemenyEntity.Kulonszolgaltatasok.Contains("K_EFF")) Then
                        xoKuldemenyEntity.Kulonszolgaltatasok.Remove("K_EFF")
                        xoKuldemenyEntity.EErt = 0
                    End If
                    iImport = 2
                End If
                If (xoKuldemenyEntity.Kulonszolgaltatasok.Contains("K_EFC") And moDALVORIXBase.getDijTipus.Equals("CIMKIS")) Then
                    If (xoKuldemenyEntity.Kulonszolgaltatasok.Contains("K_EFC")) Then
                        xoKuldemenyEntity.Kulonszolgaltatasok.Remove("K_EFC")
                        xoKuldemenyEntity.EEloj = 0
                    End If
                    iImport = 2
                End If
            End If

            ' The storage time chosen above is applied, this time with its error checked.
            ThrowEx(moDALVORIXBase.SetOrzido(xoKuldemenyEntity.OrzIdo), bSilent)

            ' A méret beállítása
            Dim oMeret As clsDALVORIXBase.MeretStruct = New clsDALVORIXBase.MeretStruct()
            oMeret.MeretX = xoKuldemenyEntity.MeretX
            oMeret.MeretY = xoKuldemenyEntity.MeretY
            oMeret.MeretZ = xoKuldemenyEntity.MeretZ

            Dim bTerjedelmesTobbMint1 As Boolean = False

            ' Any zero dimension means no size was given. SetMeret is then called without checking
            ' its result, and the A_176_NET service and the "CS" delivery place report a missing
            ' size (resources 122 and 124).
            If oMeret.MeretX = 0 Or oMeret.MeretY = 0 Or oMeret.MeretZ = 0 Then
                moDALVORIXBase.SetMeret(oMeret)
                If moDALVORIXBase.AlapSzolg.sSzolgId = "A_176_NET" Then ThrowEx(clsResManager.GetString(122), bSilent) 'KeznekKezbesitesNemTerjedelmes
                If moDALVORIXBase.sKezbesitesHelye = "CS" Then ThrowEx(clsResManager.GetString(124), bSilent) 'SzélesCsomagautomatanemTerjedelmes
            Else
                bTerjedelmesTobbMint1 = True
                ' The size error is also silenced for A_175_UZL when it is not delivered to "CS".
                ' Any dimension equal to 1 clears the flag. Example: 30 x 20 x 1 leaves it False,
                ' so the size-class block below is skipped.
                ThrowEx(moDALVORIXBase.SetMeret(oMeret), bSilent Or (moDALVORIXBase.AlapSzolg.sSzolgId = "A_175_UZL" AndAlso moDALVORIXBase.sKezbesitesHelye <> "CS"))
                If (oMeret.MeretX = 1 Or oMeret.MeretY = 1 Or oMeret.MeretZ = 1) Then bTerjedelmesTobbMint1 = False
            End If

            ' Every default service must appear in the entity's list. A missing one is reported
            ' with resource 74 and the service name.
            For Each AlapertSzolg As clsIgKulonSzolg In moDALVORIXBase.AlapertKSzolgok.Values

                If Not xoKuldemenyEntity.Kulonszolgaltatasok.Contains(AlapertSzolg.KulonSzolg.sKSzolgId) Then

                    ThrowEx(String.Format(clsResManager.GetString(74), AlapertSzolg.KulonSzolg.sNev), bSilent)
                End If
            Next

            ' First pass: each entity service not yet on the shipment is looked up for the base
            ' service and added with an empty mode argument. The add result is ignored.
            For Each sKSzolg As String In xoKuldemenyEntity.Kulonszolgaltatasok
                If moDALVORIXBase.Item(sKSzolg) Is Nothing Then
                    Dim sErrStr1 As String = ""
                    Dim oKSz1 As clsKulonszolg = clsPBFGlobal.GetKulonSzolg(moDALVORIXBase.AlapSzolg.sSzolgId, sKSzolg, sErrStr1)
                    If Not String.IsNullOrEmpty(sErrStr1) OrElse oKSz1 Is Nothing Then ThrowEx(sErrStr1, bSilent)
                    moDALVORIXBase.UjKulonszolg(oKSz1, "")
                End If

            Next

            ' Second pass: services still missing after the first pass get another attempt with
            ' the "EUVOROKLES" argument, and this time the add result is checked.
            For Each sKSzolg As String In xoKuldemenyEntity.Kulonszolgaltatasok
                If moDALVORIXBase.Item(sKSzolg) Is Nothing Then
                    Dim sErrStr1 As String = ""
                    Dim oKSz1 As clsKulonszolg = clsPBFGlobal.GetKulonSzolg(moDALVORIXBase.AlapSzolg.sSzolgId, sKSzolg, sErrStr1)
                    sErrStr1 = moDALVORIXBase.UjKulonszolg(oKSz1, "EUVOROKLES")    ' 2017.08.23 Egyeztetések.xlsx
                    If Not String.IsNullOrEmpty(sErrStr1) Then ThrowEx(sErrStr1, bSilent)
                End If
            Next

            'Ha UZL és nem vezér, akkor legalább az időablakot nézze meg a vezérből! Az adott "vezérhez" tartozó csomagokhoz figyel a UZL, mert ehhez van csomagcédula
            If moDALVORIXBase.AlapSzolg.sSzolgId = "A_175_UZL" AndAlso Not EnVagyokAVezer(xoModified) Then
                For Each OzliVKSz As clsIgKulonSzolg In OzliVezer.IgenybevettKSzolgok.Values 'IgenybevettKSzolgok
                    If OzliVKSz.KulonSzolg.sCimDijKisero = "S" Then
                        'Ha a küldemény még nem tartalmazná, akkor hozzáadjuk
                        If Not moDALVORIXBase.IgenybevettKSzolgok.Eleme(OzliVKSz.KulonSzolg.sKSzolgId) Then
                            moDALVORIXBase.UjKulonszolg(OzliVKSz.KulonSzolg, "EUVOROKLES")
                            xoKuldemenyEntity.Kulonszolgaltatasok.Add(OzliVKSz.KulonSzolg.sKSzolgId)
                        End If

                        'Időablak és fix napi kézbesítés nem ugorhatott ki a Gyűjtőcsomagból!
                        If OzliVKSz.KulonSzolg.sKSzolgId = "K_IDA" Then
                            If Not xoKuldemenyEntity.IdoAblak = OzliVezer.sIdoablak Then xoKuldemenyEntity.IdoAblak = OzliVezer.sIdoablak
                        End If
                        If OzliVKSz.KulonSzolg.sKSzolgId = "K_FNK" Then
                            If Not xoKuldemenyEntity.DFixNapiKezb = OzliVezer.sFixNapiKezbesitesDatuma Then xoKuldemenyEntity.DFixNapiKezb = OzliVezer.sFixNapiKezbesitesDatuma
                        End If

                    End If
                Next
            End If

            ' Runs only when all three dimensions exceed 1 and the minimum bulky size is reached.
            ' The classes are tried in order (bulky, individual, extra) and the first match wins.
            ' Its service among K_TER, K_EKE and K_EXT is added after the other two are removed,
            ' so at most one of them stays.
            If bTerjedelmesTobbMint1 AndAlso oMeret.MinimumTerjedelmes(moDALVORIXBase.KezbesitesHelye) Then
                If oMeret.IsTerjedelmes(moDALVORIXBase.sKezbesitesHelye) Then
                    ' The other two services are removed only while K_TER is still missing. If
                    ' K_TER is already present, nothing in this branch changes.
                    If moDALVORIXBase.Item("K_TER") Is Nothing Then
                        If Not moDALVORIXBase.Item("K_EKE") Is Nothing Then
                            DirectCast(moDALVORIXBase, clsKuldemeny).KulonszolgTorol(moDALVORIXBase.Item("K_EKE").KulonSzolg, "")
                        End If
                        If Not moDALVORIXBase.Item("K_EXT") Is Nothing Then
                            DirectCast(moDALVORIXBase, clsKuldemeny).KulonszolgTorol(moDALVORIXBase.Item("K_EXT").KulonSzolg, "")
                        End If

                        Dim sErrStrX As String = ""
                        Dim oKSz As clsKulonszolg = clsPBFGlobal.GetKulonSzolg(moDALVORIXBase.AlapSzolg.sSzolgId, "K_TER", sErrStrX)
                        sErrStrX = moDALVORIXBase.UjKulonszolg(oKSz, "")
                        If Not String.IsNullOrEmpty(sErrStrX) Then ThrowEx(sErrStrX, bSilent)
                    End If
                ElseIf oMeret.IsEgyedi(xoKuldemenyEntity.Suly, moDALVORIXBase.sKezbesitesHelye) Then
                    ' An individual-size item gets storage time "0" unless the entity's fee type
                    ' is CIMKIS.
                    If Not xoKuldemenyEntity.OrzIdo.Equals("0") And xoKuldemenyEntity.DijTipus <> "CIMKIS" Then
                        xoKuldemenyEntity.OrzIdo = (0)
                        moDALVORIXBase.SetOrzido(xoKuldemenyEntity.OrzIdo)
                    End If

                    If Not moDALVORIXBase.Item("K_TER") Is Nothing Then
                        DirectCast(moDALVORIXBase, clsKuldemeny).KulonszolgTorol(moDALVORIXBase.Item("K_TER").KulonSzolg, "")
                    End If

                    If Not moDALVORIXBase.Item("K_EXT") Is Nothing Then
                        DirectCast(moDALVORIXBase, clsKuldemeny).KulonszolgTorol(moDALVORIXBase.Item("K_EXT").KulonSzolg, "")
                    End If

                    If moDALVORIXBase.Item("K_EKE") Is Nothing Then
                        Dim sErrStrX As String = ""
                        Dim oKSz As clsKulonszolg = clsPBFGlobal.GetKulonSzolg(moDALVORIXBase.AlapSzolg.sSzolgId, "K_EKE", sErrStrX)
                        sErrStrX = moDALVORIXBase.UjKulonszolg(oKSz, "")
                        If Not String.IsNullOrEmpty(sErrStrX) Then ThrowEx(sErrStrX, bSilent)
                    End If
                ElseIf oMeret.IsExtra(moDALVORIXBase.sKezbesitesHelye) Then

                    If moDALVORIXBase.Item("K_EXT") Is Nothing Then
                        If Not moDALVORIXBase.Item("K_EKE") Is Nothing Then
                            DirectCast(moDALVORIXBase, clsKuldemeny).KulonszolgTorol(moDALVORIXBase.Item("K_EKE").KulonSzolg, "")
                        End If
                        If Not moDALVORIXBase.Item("K_TER") Is Nothing Then
                            DirectCast(moDALVORIXBase, clsKuldemeny).KulonszolgTorol(moDALVORIXBase.Item("K_TER").KulonSzolg, "")
                        End If

                        Dim sErrStrX As String = ""
                        Dim oKSz As clsKulonszolg = clsPBFGlobal.GetKulonSzolg(moDALVORIXBase.AlapSzolg.sSzolgId, "K_EXT", sErrStrX)
                        sErrStrX = moDALVORIXBase.UjKulonszolg(oKSz, "")
                        If Not String.IsNullOrEmpty(sErrStrX) Then ThrowEx(sErrStrX, bSilent)
                    End If
                Else
                    ' The size matches no class. All three size services are removed before the
                    ' error is raised, so they stay removed even if the error is silenced.
                    If Not moDALVORIXBase.Item("K_EKE") Is Nothing Then
                        DirectCast(moDALVORIXBase, clsKuldemeny).KulonszolgTorol(moDALVORIXBase.Item("K_EKE").KulonSzolg, "")
                    End If
                    If Not moDALVORIXBase.Item("K_TER") Is Nothing Then
                        DirectCast(moDALVORIXBase, clsKuldemeny).KulonszolgTorol(moDALVORIXBase.Item("K_TER").KulonSzolg, "")
                    End If
                    If Not moDALVORIXBase.Item("K_EXT") Is Nothing Then
                        DirectCast(moDALVORIXBase, clsKuldemeny).KulonszolgTorol(moDALVORIXBase.Item("K_EXT").KulonSzolg, "")
                    End If
                    ThrowEx("Hibás méret.", bSilent)
                End If
            End If

            ' K_EFC and K_EFF are added automatically when the matching channel value is above
            ' zero and the fee type is not CIMKIS.
            If moDALVORIXBase.Item("K_EFC") Is Nothing AndAlso xoKuldemenyEntity.EEloj > 0 AndAlso Not moDALVORIXBase.getDijTipus.Equals("CIMKIS") Then 'Címzetti Elektronikus Értesítés - K_EFC
                Dim sErrStrX As String = ""
                Dim oKSz As clsKulonszolg = clsPBFGlobal.GetKulonSzolg(moDALVORIXBase.AlapSzolg.sSzolgId, "K_EFC", sErrStrX)
                sErrStrX = moDALVORIXBase.UjKulonszolg(oKSz, "")
                If Not String.IsNullOrEmpty(sErrStrX) Then ThrowEx(sErrStrX, bSilent)
            End If

            If moDALVORIXBase.Item("K_EFF") Is Nothing AndAlso xoKuldemenyEntity.EErt > 0 AndAlso Not moDALVORIXBase.getDijTipus.Equals("CIMKIS") Then 'Feladói Elektronikus Értesítés - K_EFF
                Dim sErrStrX As String = ""
                Dim oKSz As clsKulonszolg = clsPBFGlobal.GetKulonSzolg(moDALVORIXBase.AlapSzolg.sSzolgId, "K_EFF", sErrStrX)
                sErrStrX = moDALVORIXBase.UjKulonszolg(oKSz, "")
                If Not String.IsNullOrEmpty(sErrStrX) Then ThrowEx(sErrStrX, bSilent)
            End If

            ' The amount and the service must agree. A zero amount with K_UVT present gives
            ' resource 75. A non-zero amount without K_UVT gives resource 76.
            If xoKuldemenyEntity.UvOsszeg = 0 Then
                If Not moDALVORIXBase.Item("K_UVT") Is Nothing Then
                    ThrowEx(clsResManager.GetString(75), bSilent)
                End If
            Else
                If moDALVORIXBase.Item("K_UVT") Is Nothing Then
                    ThrowEx(clsResManager.GetString(76), bSilent)
                Else
                    With DirectCast(moDALVORIXBase.Item("K_UVT"), clsKSzUVT)
                        ThrowEx(.SetOsszeg(xoKuldemenyEntity.UvOsszeg, False), bSilent)
                        .bFizdijjalNoveltUV = xoKuldemenyEntity.IsFizDijalNoveltUv
                        ' The original amount is kept separately, because the fee-increased loop
                        ' below overwrites the service amount with the shipping fee.
                        .dEredetiUVOsszeg = xoKuldemenyEntity.UvOsszeg
                        .iEUtDijSzazalek = xoKuldemenyEntity.EUtDijSzazalek
                    End With
                End If
            End If

            ' An empty fixed delivery date must go with no K_FNK (resource 129). A date requires
            ' K_FNK (resource 130), and the date is decoded by clsPOBCoder before it is set.
            If xoKuldemenyEntity.DFixNapiKezb = "" Then
                If Not moDALVORIXBase.Item("K_FNK") Is Nothing Then
                    ThrowEx(clsResManager.GetString(129), bSilent)
                End If
            Else
                If moDALVORIXBase.Item("K_FNK") Is Nothing Then
                    ThrowEx(clsResManager.GetString(130), bSilent)
                Else
                    With DirectCast(moDALVORIXBase.Item("K_FNK"), clsKSzFNK)
                        ThrowEx(.SetKezbesitesNapja(clsPOBCoder.DecodeDate(xoKuldemenyEntity.DFixNapiKezb)), bSilent)
                    End With
                End If
            End If

            ' K_HUL is allowed only together with K_INV.
            If Not moDALVORIXBase.Item("K_HUL") Is Nothing And moDALVORIXBase.Item("K_INV") Is Nothing Then
                ThrowEx(clsResManager.GetString(134), bSilent)
            End If

            ' A blank waste code must go with no K_HUL (resource 132). A non-blank code requires
            ' K_HUL (resource 133) and is passed to SetEWCKod.
            If String.IsNullOrWhiteSpace(xoKuldemenyEntity.Hulladek) Then
                If Not moDALVORIXBase.Item("K_HUL") Is Nothing Then
                    ThrowEx(clsResManager.GetString(132), bSilent)
                End If
            Else
                If moDALVORIXBase.Item("K_HUL") Is Nothing Then
                    ThrowEx(clsResManager.GetString(133), bSilent)
                Else
                    With DirectCast(moDALVORIXBase.Item("K_HUL"), clsKSzHUL)
                        ThrowEx(.SetEWCKod(xoKuldemenyEntity.Hulladek), bSilent)
                    End With
                End If
            End If

            ' A zero K_ENY amount must go with no K_ENY service (resource 77). A non-zero amount
            ' requires the service (resource 78).
            If xoKuldemenyEntity.EnyOsszeg = 0 Then
                If Not moDALVORIXBase.Item("K_ENY") Is Nothing Then
                    ThrowEx(clsResManager.GetString(77), bSilent)
                End If
            Else
                If moDALVORIXBase.Item("K_ENY") Is Nothing Then
                    ThrowEx(clsResManager.GetString(78), bSilent)
                Else
                    With DirectCast(moDALVORIXBase.Item("K_ENY"), clsKSzENY)
                        ThrowEx(.SetOsszeg(xoKuldemenyEntity.EnyOsszeg), bSilent)
                    End With
                End If
            End If

            ' The weight is checked only now, after the service set is final.
            ThrowEx(moDALVORIXBase.SetSuly(xoKuldemenyEntity.Suly), bSilent)

            ' Both mismatches between the time window and K_IDA report the same resource 118.
            If xoKuldemenyEntity.IdoAblak <> "" Then
                If moDALVORIXBase.Item("K_IDA") Is Nothing Then
                    ThrowEx(clsResManager.GetString(118), bSilent)
                Else
                    With DirectCast(moDALVORIXBase.Item("K_IDA"), clsKSzIda)
                        ThrowEx(.SetIdoAblak(xoKuldemenyEntity.IdoAblak), bSilent)
                    End With
                End If
            Else
                If Not moDALVORIXBase.Item("K_IDA") Is Nothing Then
                    ThrowEx(clsResManager.GetString(118), bSilent)
                End If
            End If

            ' The storage time is applied again, because the individual-size branch may have
            ' changed it to "0".
            ThrowEx(moDALVORIXBase.SetOrzido(xoKuldemenyEntity.OrzIdo), bSilent)

            ' The K_EFC channel needs contact data. Channel 2 needs a phone number and channel 1
            ' an email address, taken from the sender when the shipment is inverse and from the
            ' addressee otherwise.
            Dim oKSzEFFC As clsKSzEFFC = moDALVORIXBase.Item("K_EFC")
            If Not oKSzEFFC Is Nothing Then
                If xoKuldemenyEntity.EEloj = 2 Then     'Telefonos
                    If String.IsNullOrWhiteSpace(IIf(moDALVORIXBase.isInverz, moDALVORIXBase.GetFelado.sTelefon, moDALVORIXBase.GetCimzett.sTelefon)) Then
                        ThrowEx(clsResManager.GetString(127), bSilent)
                    End If
                ElseIf xoKuldemenyEntity.EEloj = 1 Then  'Emailes
                    Dim xsEmailCim = IIf(moDALVORIXBase.isInverz, moDALVORIXBase.GetFelado.sEmail, moDALVORIXBase.GetCimzett.sEmail)
                    ' The email must be non-empty, at most 60 characters and match the pattern:
                    ' dot-separated local parts, "@", domain labels, and at least two letters
                    ' after the last dot. Two dots in a row or a one-letter ending fail.
                    If (String.IsNullOrEmpty(xsEmailCim) OrElse xsEmailCim.Length > 60 OrElse Not (New Text.RegularExpressions.Regex("^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$").IsMatch(xsEmailCim))) Then
                        ThrowEx(clsResManager.GetString(126), bSilent)
                    End If
                End If
                ThrowEx(oKSzEFFC.SetCsatorna(xoKuldemenyEntity.EEloj), bSilent)
            End If

            ' K_EFF takes its channel from EErt, with no contact check.
            oKSzEFFC = moDALVORIXBase.Item("K_EFF")
            If Not oKSzEFFC Is Nothing Then
                ThrowEx(oKSzEFFC.SetCsatorna(xoKuldemenyEntity.EErt), bSilent)
            End If

            ' Base and extra fees are calculated first. The payable fee is calculated in Finally,
            ' so it runs even when they fail. Both failure paths report resource 79.
            Try
                moDALVORIXBase.AlapdijSzamitas()
                moDALVORIXBase.KulondijSzamitas()
            Catch e As Exception
                ThrowEx(clsResManager.GetString(79), bSilent)
            Finally
                Try
                    DirectCast(moDALVORIXBase, clsKuldemeny).FizdijSzamitas(False) 'A végén, mivel a szolgáltatások és különszolgáltatások ára beállt, lefuttatjuk a fizetendő díjra is
                Catch e As Exception
                    ThrowEx(clsResManager.GetString(79), bSilent)
                End Try
            End Try


            ' The flags are written again because the fee calculation ran after the earlier
            ' assignment. For a fee-increased cash-on-delivery, the leader's base fee is refreshed
            ' first.
            Dim xoKSzUVT As clsKSzUVT = moDALVORIXBase.Item("K_UVT")
            If Not xoKSzUVT Is Nothing Then
                xoKSzUVT.bFizdijjalNoveltUV = xoKuldemenyEntity.IsFizDijalNoveltUv
                xoKSzUVT.dEredetiUVOsszeg = xoKuldemenyEntity.UvOsszeg
                If xoKSzUVT.bFizdijjalNoveltUV Then
                    VezercsomagDijanakUjraSzamitasa()
                    Dim nLastFizDij As Decimal = 0
                    Dim sHibaStr As String = ""
                    Try
                        ' Fixed-point loop. The cash-on-delivery amount is set to the current
                        ' shipping fee and the fees are recalculated, repeating until two passes
                        ' give the same FizDij_. Only the last pass's SetOsszeg error survives.
                        Do
                            nLastFizDij = moDALVORIXBase.FizDij_
                            sHibaStr = xoKSzUVT.SetOsszeg(moDALVORIXBase.dSzallitasiDij, False)
                            moDALVORIXBase.KulondijSzamitas()
                            DirectCast(moDALVORIXBase, clsKuldemeny).FizdijSzamitas(False)
                        Loop Until nLastFizDij = moDALVORIXBase.FizDij_
                    Catch ex As Exception
                        ' An exception inside the loop becomes resource 80 unless SetOsszeg
                        ' already returned an error text.
                        If sHibaStr = "" Then sHibaStr = clsResManager.GetString(80)
                    End Try

                    ThrowEx(sHibaStr, bSilent)
                End If
            End If

        Catch e As Exception
            sErrorString = e.Message
            meState = meDALVORIXVarazsoltKuldemenyStatusz.eHibas
        End Try

        ' An empty result means success, silenced errors or an excluded item.
        Return sErrorString
    End Function

#Region "2022.02.01."
    ''' <summary>
    ''' When this item is not the leader, the leader's base fee is recalculated before the
    ''' fee-increased loop uses the shipping fee.
    ''' </summary>
    Private Sub VezercsomagDijanakUjraSzamitasa()
        Dim oVezer As clsDALVORIXBase = moDALVORIXBase.oSzallitmany.getVezer(moDALVORIXBase)

        If Not oVezer Is Nothing AndAlso Not oVezer.Equals(moDALVORIXBase) Then
            oVezer.AlapdijSzamitas()
        End If

    End Sub

    ''' <summary>
    ''' Returns True when there is no leader, when the leader is this shipment, or when the leader
    ''' is the xoModified object passed by the caller. Only a different, existing leader gives
    ''' False.
    ''' </summary>
    Private Function EnVagyokAVezer(ByVal xoModified As clsDALVORIXBase) As Boolean
        Dim xbIsVezer As Boolean = False
        Dim oVezer As clsDALVORIXBase = moDALVORIXBase.oSzallitmany.getVezer(moDALVORIXBase)

        If Not oVezer Is Nothing AndAlso oVezer.Equals(moDALVORIXBase) Then xbIsVezer = True
        If Not oVezer Is Nothing AndAlso Not xoModified Is Nothing AndAlso oVezer.Equals(xoModified) Then xbIsVezer = True
        If oVezer Is Nothing Then xbIsVezer = True

        Return xbIsVezer

    End Function
#End Region

    ''' <summary>
    ''' Marks the item excluded, so SetKuldemenyAdatok skips it.
    ''' </summary>
    Public Sub SetKizart()
        meState = meDALVORIXVarazsoltKuldemenyStatusz.eKizart
    End Sub

    Public Sub SetEngedelyez()
        meState = meDALVORIXVarazsoltKuldemenyStatusz.eHelyes
    End Sub
    ''' <summary>
    ''' SetInverz runs first and may already exclude the item. After that, the item stays allowed
    ''' only when bUV matches whether K_UVT is a default service. Example: bUV True with K_UVT among
    ''' the defaults leaves eHelyes, and bUV False with it excludes.
    ''' </summary>
    Public Sub SetUV(ByVal bUV As Boolean, ByVal bInverz As Boolean)
        SetInverz(bInverz)
        If Not meState = meDALVORIXVarazsoltKuldemenyStatusz.eKizart Then
            If bUV Then
                If Not oKuldemeny.AlapertKSzolgok.Eleme("K_UVT") Then
                    SetKizart()
                Else
                    SetEngedelyez()
                End If
            Else
                If Not oKuldemeny.AlapertKSzolgok.Eleme("K_UVT") Then
                    SetEngedelyez()
                Else
                    SetKizart()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The state is overwritten without looking at the old one. It therefore re-enables an item
    ''' excluded earlier and also clears eHibas when bInverz matches whether K_INV is a default
    ''' service.
    ''' </summary>
    Public Sub SetInverz(ByVal bInverz As Boolean)
        If Not bInverz Then
            If oKuldemeny.AlapertKSzolgok.Eleme("K_INV") Then
                SetKizart()
            Else
                SetEngedelyez()
            End If
        Else
            If oKuldemeny.AlapertKSzolgok.Eleme("K_INV") Then
                SetEngedelyez()
            Else
                SetKizart()
            End If
        End If

        ' The storage time is cleared after each call. Its result is ignored.
        oKuldemeny.SetOrzido("")
    End Sub

    ''' <summary>
    ''' Átírja a küldemény kiszámított díjait a KuldemenyEntity-be.
    ''' </summary>
    ''' <param name="xoKuldemenyEntity">az érintett küldemény entity</param>
    Public Sub UpdateDijInEntity(ByRef xoKuldemenyEntity As KuldemenyEntity)
        ' Copies five fee values, which are current only after SetKuldemenyAdatok has run the fee
        ' calculation.
        xoKuldemenyEntity.FizDij = oKuldemeny.FizDij_
        xoKuldemenyEntity.KulonDij = oKuldemeny.FizKulonDij
        xoKuldemenyEntity.AlapDij = oKuldemeny.FizAlapdij
        xoKuldemenyEntity.EUtDij = oKuldemeny.dEUtDij
        xoKuldemenyEntity.SzallitasiDij = oKuldemeny.dSzallitasiDij
    End Sub


End Class

End Namespace
