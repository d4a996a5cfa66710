' Wraps one international shipment so that it can be filled from a data-layer shipment entity and
' a sender-list entity, checked, priced, and left with a status and an error text. The constructor
' builds the shipment for a variant. SetKuldemenyAdatok then copies addresses, customs data,
' weight, country and extra services onto it, checks the amounts and notification channels, runs
' the fee calculations and returns the error text. After that, UpdateDijInEntity can copy the fees
' back. A shipment marked excluded is skipped by SetKuldemenyAdatok, and SetENY switches between
' excluded and enabled. The file also holds a string-keyed tree node and a delivery-place/extra
' value pair that compares by content.
Option Explicit On

Imports ClsStr1
Imports System.Text.RegularExpressions
Imports Cimiratkitolto.DataRepository
Imports Cimiratkitolto.Model

Namespace DralaTo

Public Class clsNemzetkoziVarazsoltKuldemeny
    Private moNemzBase As clsNemzetkoziBase
    ''' <summary>
    ''' Reset to empty at the start of each SetKuldemenyAdatok call that is not excluded, then
    ''' filled from the caught exception's message; the same text is the call's return value.
    ''' </summary>
    Public sErrorString As String

    Public ReadOnly Property eKuldemenyTipus() As clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus
        Get
            ' Maps the base service id of the shipment to the type enum; an id outside the six
            ' listed leaves the result at the enum's default value. SetKuldemenyAdatok uses it to
            ' apply the value-declaration rule only to the two parcel types.
            Select Case oKuldemeny.AlapSzolg.sSzolgId
                Case "A_123_EUP"
                    eKuldemenyTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.EuropaPlusz
                Case "A_122_ECS"
                    eKuldemenyTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.ElsobbsegiPostaCsomag
                Case "A_121_CSG"
                    eKuldemenyTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.PostaCsomag
                Case "A_13_EMS"
                    eKuldemenyTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.EMS
                Case "A_125_HAR"
                    eKuldemenyTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.Talvotor
                Case "A_125_HAI"
                    eKuldemenyTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.InverzTalvotor
            End Select
        End Get
    End Property

    Public Enum meNemzetkoziVarazsoltKuldemenyStatusz
        eHelyes    ' később állapot szerint módosulhat, jelenleg A-menü
        eHibas
        eKizart    ' C-es menü sorból kikapcsolt küldemény
    End Enum
    ''' <summary>
    ''' Set to eHelyes by the constructor and at the start of each processed SetKuldemenyAdatok
    ''' call, set to eHibas when that call catches an exception, and set to eKizart only through
    ''' SetKizart, which SetENY may call.
    ''' </summary>
    Private meState As meNemzetkoziVarazsoltKuldemenyStatusz
    Public ReadOnly Property eState As meNemzetkoziVarazsoltKuldemenyStatusz
        Get
            eState = meState
        End Get
    End Property
    Public ReadOnly Property oKuldemeny() As clsNemzetkoziBase
        Get
            oKuldemeny = moNemzBase
        End Get
    End Property

    ''' <summary>
    ''' gUjKuldemeny supplies the shipment for the variant id; the indexer by service id yields
    ''' Nothing when the shipment lacks that service, so the document type is passed on only if cash
    ''' on delivery is already part of the shipment.
    ''' </summary>
    Public Sub New(xsValtozatId As String, sBizTipus As String)
        moNemzBase = Nothing
        sErrorString = ""
        moNemzBase = gUjKuldemeny(xsValtozatId)
        Dim oUvt As clsKSzUVT = moNemzBase("K_UVT")
        If oUvt IsNot Nothing Then
            oUvt.SetBizTipus(sBizTipus)
        End If
        sErrorString = ""
        meState = meNemzetkoziVarazsoltKuldemenyStatusz.eHelyes
    End Sub

    ''' <summary>
    ''' Copies the four fee figures from the shipment into the entity; they reflect the last fee
    ''' calculation, so this is meaningful only after SetKuldemenyAdatok has run.
    ''' </summary>
    Public Sub UpdateDijInEntity(ByRef xoKuldemenyEntity As NemzetkoziKuldemenyEntity)
        xoKuldemenyEntity.FizDij = oKuldemeny.FizDij_
        xoKuldemenyEntity.AlapDij = oKuldemeny.FizAlapdij
        xoKuldemenyEntity.EUtDij = oKuldemeny.dEUtDij
        xoKuldemenyEntity.SzallitasiDij = oKuldemeny.dSzallitasiDij
    End Sub

    ''' <summary>
    ''' Applies the entity to the wrapped shipment step by step, and each step can stop the run
    ''' through ThrowEx. With bSilent set, most checks pass quietly, but the customer-data length
    ''' checks and the unknown-country check still throw. iImport = 1 also stores the entity on the
    ''' shipment.
    ''' </summary>
    Public Function SetKuldemenyAdatok(ByRef xoKuldemenyEntity As NemzetkoziKuldemenyEntity, xoFeladoJegyzekEntity As NemzetkoziFeladojegyzekEntity,
                     xoModified As clsNemzetkoziBase, ByRef iImport As Long, Optional bSilent As Boolean = False) As String

        ' An excluded shipment returns an empty string without being touched, so it never reports
        ' an error and keeps its excluded state.
        If meState = meNemzetkoziVarazsoltKuldemenyStatusz.eKizart Then
            SetKuldemenyAdatok = ""
            Exit Function
        End If
        meState = meNemzetkoziVarazsoltKuldemenyStatusz.eHelyes
        sErrorString = ""

        Try
            'EUREKA_AVS_2194 - MSZR ellenőrzés kikerült a DLL-ből
            If xoKuldemenyEntity.IsFizDijalNoveltUv _
                    AndAlso xoKuldemenyEntity.Kulonszolgaltatasok.Contains("K_BER") Then

                ' Fee-increased cash on delivery may not be combined with K_BER; the message is
                ' resource 30 formatted with the display names of both services.
                ThrowEx(String.Format(clsResManager.GetString(30), clsResManager.GetString("K_BER"), clsResManager.GetString("K_UVSZ")), bSilent)
            End If

            'EUREKA_AVS_2826 - ugyfeladat mezőhosszúság ellenőrzés
            If Not String.IsNullOrEmpty(xoKuldemenyEntity.Ugyfeladat1) AndAlso xoKuldemenyEntity.Ugyfeladat1.Length > 40 Then
                ' Customer data longer than 40 characters is rejected; null or empty is allowed.
                ' This check ignores bSilent.
                ThrowEx(clsResManager.GetString(30) & " 1")
            End If
            If Not String.IsNullOrEmpty(xoKuldemenyEntity.Ugyfeladat2) AndAlso xoKuldemenyEntity.Ugyfeladat2.Length > 40 Then
                ThrowEx(clsResManager.GetString(30) & " 2")
            End If

            moNemzBase.SetRelacio("K")

            moNemzBase.GetCimzett.Nev = xoKuldemenyEntity.CimzettNev
            moNemzBase.GetCimzett.Szervezet = xoKuldemenyEntity.CimzettSzervezet
            moNemzBase.GetCimzett.Telepules = xoKuldemenyEntity.CimzettTelepules
            moNemzBase.GetCimzett.Cim = xoKuldemenyEntity.CimzettCim
            moNemzBase.GetCimzett.sPartnerKod = xoKuldemenyEntity.CimzettPartnerKod
            moNemzBase.GetCimzett.sTelefon = xoKuldemenyEntity.CimzettTelefon
            moNemzBase.GetCimzett.sFax = xoKuldemenyEntity.CimzettFax
            moNemzBase.GetCimzett.sEmail = xoKuldemenyEntity.CimzettEmail

            moNemzBase.GetCimzett.sPartnerKod = xoKuldemenyEntity.CimzettPartnerKod

            ' EEloj goes to the recipient and EErt to the sender; the same two values later decide
            ' whether K_EFC and K_EFF are added and which channel each one gets.
            moNemzBase.GetCimzett.iEE = xoKuldemenyEntity.EEloj
            moNemzBase.GetFelado.iEE = xoKuldemenyEntity.EErt

            moNemzBase.sUgyfelAdat1 = xoKuldemenyEntity.Ugyfeladat1
            moNemzBase.sUgyfelAdat2 = xoKuldemenyEntity.Ugyfeladat2

            moNemzBase.sMegjegyzes = xoKuldemenyEntity.Megjegyzes
            moNemzBase.EmailStatus = xoKuldemenyEntity.CimiratEmailStatusz
            moNemzBase.dVamertek = xoKuldemenyEntity.Vamertek
            moNemzBase.sExportEngedelyszam = xoKuldemenyEntity.ExportEngedelyszam
            moNemzBase.sValutanem = xoKuldemenyEntity.Valutanem
            moNemzBase.sUtanvetelValutanem = xoKuldemenyEntity.UtanvetelValutanem

            moNemzBase.RestoreAzonosito(xoKuldemenyEntity.Azonosito)

            Dim oEMS As clsEMS = TryCast(moNemzBase, clsEMS)
            If oEMS IsNot Nothing Then
                ' EMSPrintPakk equal to 1 marks an EMS shipment as discounted, and any other value
                ' clears the mark; shipments that are not EMS skip this step.
                oEMS.SetKedvezmenyes(If(xoKuldemenyEntity.EMSPrintPakk = 1, True, False))
            End If

            moNemzBase.GetFelado.SetIranyitoszam(xoFeladoJegyzekEntity.FeladoIranyitoszam)
            moNemzBase.GetFelado.sEmail = xoFeladoJegyzekEntity.FeladoEmail
            moNemzBase.GetFelado.sTelefon = xoFeladoJegyzekEntity.FeladoTelefonszam
            moNemzBase.GetFelado.sFax = xoFeladoJegyzekEntity.FeladoFax

            ' Previously chosen extra services are dropped here so that the list is rebuilt purely
            ' from the entity's service ids further down.
            moNemzBase.RemoveValasztottKSzolgok()

            moNemzBase.SetDokumentumokVamadatok(xoKuldemenyEntity)

            'Ha VNY kiválasztva, akkor az azonos módon történik, mint a KATT belföldi modulban
            'Azaz, a Tértivevény szolgáltatás elemei, és a POT is automatikusan belekerül a Küldeménybe
            If xoKuldemenyEntity.Kulonszolgaltatasok.Contains("K_VNY") Then
                ' VNY with at least two customs items forces K_POT into the entity's list and
                ' derives the page count by integer division; for example, 5 items gives (5+1)\3 =
                ' 2 and 4 items gives 5\3 = 1. With fewer items, K_POT is removed and the page
                ' count is zeroed.
                If xoKuldemenyEntity.Vamadatok.Count >= 2 Then
                    'csak akkor lehet kiválasztva a VNY, ha eleve került POT-ra vonatozó adat.
                    'A POT-ot bele kell tenni, ha még nincs benne, hiszen csak azonos eredetű adat vihető a potlapra

                    If Not xoKuldemenyEntity.Kulonszolgaltatasok.Contains("K_POT") Then xoKuldemenyEntity.Kulonszolgaltatasok.Add("K_POT")

                    'a POT lapszáma automatikus: (hány tétel van + 1 fejléc) / 3 (lapra max. 3 küldeményadat)
                    Dim Lapszam = (xoKuldemenyEntity.Vamadatok.Count + 1) \ 3    'a tényleges számból indulunk, mert nem feltétlenül 3-jával kell
                    If xoKuldemenyEntity.Potlapszam <> Lapszam Then
                        xoKuldemenyEntity.Potlapszam = Lapszam
                    End If
                Else
                    If xoKuldemenyEntity.Kulonszolgaltatasok.Contains("K_POT") Then
                        xoKuldemenyEntity.Kulonszolgaltatasok.Remove("K_POT")
                    End If
                    'maradt volna POT-lap megadva, de egyébként megengedett a POT
                    If xoKuldemenyEntity.Potlapszam <> 0 Then
                        xoKuldemenyEntity.Potlapszam = 0
                    End If
                End If
            End If

            ' The result of this call is ignored; the weight is set again after the services and
            ' amounts are in place, and only that later call's message is checked.
            moNemzBase.SetSuly(xoKuldemenyEntity.Suly)

            ' An unknown country code throws even in silent mode, and so does a non-empty message
            ' from SetOrszag; oOrszag is kept for the cash-on-delivery step.
            Dim oOrszag As sclsOrszag = getOrszag(xoKuldemenyEntity.CimzettOrszag)
            If oOrszag Is Nothing Then
                ThrowEx("Ismeretlen ország")
            Else
                Dim sResult As String = moNemzBase.SetOrszag(oOrszag)
                If sResult <> "" Then
                    ThrowEx(sResult)
                End If
            End If


            moNemzBase.GetCimzett.SetIranyitoszam(xoKuldemenyEntity.CimzettIrsz)

            'végig kell néznünk, hogy minden olyan alapértelmezett Küldeményszolgáltatás, ami kell van-e

            For Each oIgKSzlg As clsIgKulonSzolg In moNemzBase.AlapertKSzolgok.Values
                ' Every default service of the shipment must appear in the entity's list; a
                ' missing one raises resource 74 formatted with that service's name.
                If Not xoKuldemenyEntity.Kulonszolgaltatasok.Contains(oIgKSzlg.KulonSzolg.sKSzolgId) Then
                    ThrowEx(String.Format(clsResManager.GetString(74), oIgKSzlg.KulonSzolg.sNev), bSilent)
                End If
            Next

            'most nézzük a szolgáltatásonkénti igényeket
            'bejövő csatornán - egyrészt megjelennek az alapértelmezettek, plusz a bejött adatból hozzávett szolgáltatások

            For Each sKsz As String In xoKuldemenyEntity.Kulonszolgaltatasok
                ' First pass: each listed id that the shipment lacks is looked up for the base
                ' service and attached. Only a lookup error or a missing definition throws here;
                ' UjKulonszolg's return value is not inspected.
                If moNemzBase(sKsz) Is Nothing Then
                    Dim sErrLoc As String = ""
                    Dim oKsz As clsKulonszolg = GetKulonSzolg(moNemzBase.AlapSzolg.sSzolgId, sKsz, sErrLoc)
                    If Not String.IsNullOrEmpty(sErrLoc) OrElse oKsz Is Nothing Then _
                        ThrowEx(sErrLoc, bSilent)
                    moNemzBase.UjKulonszolg(oKsz)
                End If
            Next

            'megjelenítésnél a vicces SZOLG_FELT miatt vizsgálni kell pl kézbesítési hely azonosításra
            For Each sKsz As String In xoKuldemenyEntity.Kulonszolgaltatasok
                ' Second pass: any id that is still not attached is looked up again and added with
                ' the "EUVOROKLES" argument, and this time UjKulonszolg's returned message is
                ' thrown.
                If moNemzBase(sKsz) Is Nothing Then
                    Dim sErrLoc As String = ""
                    Dim oKsz As clsKulonszolg = GetKulonSzolg(moNemzBase.AlapSzolg.sSzolgId, sKsz, sErrLoc)
                    sErrLoc = moNemzBase.UjKulonszolg(oKsz, "EUVOROKLES")
                    If Not String.IsNullOrEmpty(sErrLoc) Then _
                        ThrowEx(sErrLoc, bSilent)

                End If
            Next

            ' A positive EEloj requires K_EFC; if the entity did not list it, it is added
            ' automatically, and any failure message from adding it is thrown.
            If moNemzBase("K_EFC") Is Nothing Then
                If xoKuldemenyEntity.EEloj > 0 Then
                    Dim sH As String = ""
                    Dim oKsz As clsKulonszolg = GetKulonSzolg(moNemzBase.AlapSzolg.sSzolgId, "K_EFC", sH)
                    sH = moNemzBase.UjKulonszolg(oKsz)
                    If Not String.IsNullOrEmpty(sH) Then
                        ThrowEx(sH, bSilent)
                    End If
                End If

            End If

            ' Same rule as above for EErt and K_EFF.
            If moNemzBase("K_EFF") Is Nothing Then
                If xoKuldemenyEntity.EErt > 0 Then
                    Dim sH As String = ""
                    Dim oKsz As clsKulonszolg = GetKulonSzolg(moNemzBase.AlapSzolg.sSzolgId, "K_EFF", sH)
                    sH = moNemzBase.UjKulonszolg(oKsz)
                    If Not String.IsNullOrEmpty(sH) Then
                        ThrowEx(sH, bSilent)
                    End If
                End If

            End If

            'és a Potlapokat megadni
            Dim oPot As clsKSzPOT
            ' The K_POT quantity comes from Potlapszam, which the VNY branch above may already
            ' have corrected.
            oPot = moNemzBase("K_POT")
            If oPot IsNot Nothing Then
                oPot.SetMennyiseg(xoKuldemenyEntity.Potlapszam)
            End If

            'Utánvétel összegének megadása
            If xoKuldemenyEntity.UvOsszeg = 0 Then
                ' The amount and the service must agree: a zero amount with K_UVT present raises
                ' resource 75, and a non-zero amount without it raises resource 76.
                If moNemzBase("K_UVT") IsNot Nothing Then
                    ThrowEx(clsResManager.GetString(75), bSilent)
                End If
            Else
                If moNemzBase("K_UVT") Is Nothing Then
                    ThrowEx(clsResManager.GetString(76), bSilent)
                Else
                    Dim oUV As clsKSzUVT = moNemzBase("K_UVT")

                    If oOrszag IsNot Nothing Then
                        ' The country is applied again and K_UVT is read again, so that the amount
                        ' is set on whatever object the shipment holds after that call.
                        moNemzBase.SetOrszag(oOrszag)
                        oUV = moNemzBase("K_UVT")
                    End If

                    ' SetOsszeg returns a message, and an empty one means the amount was accepted,
                    ' so ThrowEx does nothing in that case.
                    ThrowEx(oUV.SetOsszeg(xoKuldemenyEntity.UvOsszeg), bSilent)

                    oUV.bFizdijjalNoveltUV = xoKuldemenyEntity.IsFizDijalNoveltUv
                    oUV.dEredetiUVOsszeg = xoKuldemenyEntity.UvOsszeg

                    oUV.iEUtDijSzazalek = xoKuldemenyEntity.EUtDijSzazalek

                End If
            End If

            'Az ENY összegének megadása
            If xoKuldemenyEntity.EnyOsszeg = 0 Then
                ' Same pairing rule for ENY: a zero amount with K_ENY present raises resource 77,
                ' and a non-zero amount without it raises resource 78.
                If moNemzBase("K_ENY") IsNot Nothing Then
                    ThrowEx(clsResManager.GetString(77), bSilent)
                End If
            Else
                If moNemzBase("K_ENY") Is Nothing Then
                    ThrowEx(clsResManager.GetString(78), bSilent)
                Else
                    Dim oENY As clsKSzENY = moNemzBase("K_ENY")
                    ThrowEx(oENY.SetOsszeg(xoKuldemenyEntity.EnyOsszeg), bSilent)
                End If
            End If

            ' The second weight setting, now with its message checked after the services and
            ' amounts are attached.
            ThrowEx(moNemzBase.SetSuly(xoKuldemenyEntity.Suly), bSilent)

            moNemzBase.SetKuldemenyKategoria(xoKuldemenyEntity.KuldemenyKategoria)
            moNemzBase.SetKuldemenyKategoriaMagyarazat(xoKuldemenyEntity.KuldemenyKategoriaMagyarazat)
            moNemzBase.SetKezbesithetetlensegRendelkezes(xoKuldemenyEntity.KezbesithetetlensegRendelkezes)
            moNemzBase.SetKezbesithetetlensegRendelkezesParameter(xoKuldemenyEntity.KezbesithetetlensegRendelkezesParameter)
            moNemzBase.SetKezbesithetetlensegRendelkezesSzallitasiMod(xoKuldemenyEntity.KezbesithetetlensegRendelkezesSzallitasiMod)

            'lehetséges csatornák ellenőrzése KSZOLG/EFF,EFC csatornaszámok megadása

            Dim oKSzltEFCEFF As clsKSzEFFC = moNemzBase("K_EFC")
            ' EEloj 1 requires a valid recipient email and 2 requires a recipient phone; other
            ' values skip the checks and go straight to SetCsatorna.
            If oKSzltEFCEFF IsNot Nothing Then
                If xoKuldemenyEntity.EEloj = 2 Then 'SMS eseten nem lehet az eloj csatornanak a cimzettnek telefonszamot szammal megadni
                    If String.IsNullOrWhiteSpace(moNemzBase.GetCimzett.sTelefon) Then
                        ' ha eloj csatorna SMS es nincs megadva a cimzett telefonszama
                        ThrowEx(clsResManager.GetString(127), bSilent)
                    End If
                ElseIf xoKuldemenyEntity.EEloj = 1 Then 'Email cím regexp ellenőrzéssel
                    Dim sEmail As String = moNemzBase.GetCimzett.sEmail
                    ' The email must be non-empty, at most 60 characters, and made of
                    ' dot-separated name parts of letters, digits, _ or -, then @, then domain
                    ' parts joined by . _ or -, ending in a letter-only suffix of two or more
                    ' letters; for example, "a.b@x-y.hu" passes.
                    If String.IsNullOrEmpty(sEmail) OrElse sEmail.Length > 60 OrElse Not New Regex("^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$").IsMatch(sEmail) Then
                        ThrowEx(clsResManager.GetString(126), bSilent)
                    End If
                End If

                ThrowEx(oKSzltEFCEFF.SetCsatorna(xoKuldemenyEntity.EEloj), bSilent)
            End If
            ' The same variable is reused for K_EFF, whose channel comes from EErt.
            oKSzltEFCEFF = moNemzBase("K_EFF")
            If oKSzltEFCEFF IsNot Nothing Then
                ThrowEx(oKSzltEFCEFF.SetCsatorna(xoKuldemenyEntity.EErt), bSilent)
            End If

            ' Only for the two parcel types: choosing K_LEZ without K_ENY raises resource 137.
            If (eKuldemenyTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.ElsobbsegiPostaCsomag Or eKuldemenyTipus = clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.PostaCsomag) _
                AndAlso moNemzBase.IgenybevettKSzolgok.Eleme("K_LEZ") _
                AndAlso Not moNemzBase.IgenybevettKSzolgok.Eleme("K_ENY") Then
                ThrowEx(clsResManager.GetString(137), bSilent) 'Legrejtettebb érték nem választható az ENY szolgáltatás kiválasztása nélkül.
            End If

            ' Base and special fees are computed first; any failure there becomes resource 79.
            Try
                'kedvezmények figyelembe vétele:
                moNemzBase.AlapdijSzamitas()
                moNemzBase.KulondijSzamitas()
            Catch ex As Exception
                'EUREKA_AVS_3291
                ThrowEx(clsResManager.GetString(79), bSilent)
            Finally
                Try
                    ' Because this is in Finally, the payable fee is recomputed even when the base
                    ' or special fee calculation failed.
                    DirectCast(moNemzBase, clsKuldemeny).FizdijSzamitas()
                Catch ex As Exception
                    ThrowEx(clsResManager.GetString(79), bSilent)
                End Try
            End Try

            Dim oUVTKsz As clsKSzUVT = moNemzBase("K_UVT")
            If oUVTKsz IsNot Nothing Then
                oUVTKsz.bFizdijjalNoveltUV = xoKuldemenyEntity.IsFizDijalNoveltUv
                oUVTKsz.dEredetiUVOsszeg = xoKuldemenyEntity.UvOsszeg
                ' With fee-increased cash on delivery, the amount is repeatedly set to the
                ' shipping fee and the fees are recomputed until FizDij_ stops changing. For
                ' instance, if the fee goes 1000 to 1050 to 1050, the loop ends after the second
                ' pass.
                If oUVTKsz.bFizdijjalNoveltUV Then
                    Dim d As Decimal = 0
                    Dim s As String = ""
                    Try
                        Do
                            d = moNemzBase.FizDij_
                            s = oUVTKsz.SetOsszeg(moNemzBase.dSzallitasiDij)
                            moNemzBase.KulondijSzamitas()
                            DirectCast(moNemzBase, clsKuldemeny).FizdijSzamitas()
                        Loop While d <> moNemzBase.FizDij_ ' amíg sikerül, amíg érték változik
                    Catch ex As Exception
                        ' A failure keeps the last SetOsszeg message, or falls back to resource 80
                        ' when that message was empty; the text is then thrown after the loop.
                        If s = "" Then s = clsResManager.GetString(80)
                    End Try

                    ThrowEx(s, bSilent)
                End If
            End If

            ' Only an import run stores the entity reference on the shipment.
            If iImport = 1 Then
                moNemzBase.ImportEntity = xoKuldemenyEntity
            End If
        Catch ex As Exception
            ' Any exception ends the run at that step, so later steps are skipped and the shipment
            ' may be only partly filled; the message becomes the return value and the state
            ' becomes eHibas.
            sErrorString = ex.Message
            meState = meNemzetkoziVarazsoltKuldemenyStatusz.eHibas
        End Try

        Return sErrorString
    End Function

    ''' <summary>
    ''' Turns a message into an exception unless bSilent is set or the message is null or empty;
    ''' callers pass the results of setter calls directly because an empty result means success.
    ''' </summary>
    Private Sub ThrowEx(xsErrorString As String, Optional bSilent As Boolean = False)
        If Not bSilent AndAlso Not String.IsNullOrEmpty(xsErrorString) Then
            Throw New Exception(xsErrorString)
        End If
    End Sub

    Public Sub SetKizart()
        meState = meNemzetkoziVarazsoltKuldemenyStatusz.eKizart
    End Sub

    Public Sub SetEngedelyez()
        meState = meNemzetkoziVarazsoltKuldemenyStatusz.eHelyes
    End Sub

    ''' <summary>
    ''' Does nothing for an already excluded shipment. Otherwise the shipment stays enabled only
    ''' when bENY matches whether K_ENY is one of its default services, and it is excluded in the
    ''' other two cases.
    ''' </summary>
    Public Sub SetENY(bENY As Boolean)
        If meState <> meNemzetkoziVarazsoltKuldemenyStatusz.eKizart Then
            'A+C menü
            If bENY Then
                'itt az ENY = True és == C menü, A = Hamis
                If Not oKuldemeny.AlapertKSzolgok.Eleme("K_ENY") Then
                    SetKizart()
                Else
                    SetEngedelyez()
                End If
            Else
                'Itt az ENY = Hamis es == C menü, A =True
                If Not oKuldemeny.AlapertKSzolgok.Eleme("K_ENY") Then
                    SetEngedelyez()
                Else
                    SetKizart()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the entity's service ids that are defaults of the shipment, in list order and
    ''' including any duplicates.
    ''' </summary>
    Public Function GetIgenybevettAlapertelmezettKSzolgok(xoKuldemenyEntity As NemzetkoziKuldemenyEntity) As List(Of String)
        Dim retVal As New List(Of String)
        For Each sKsz As String In xoKuldemenyEntity.Kulonszolgaltatasok
            If moNemzBase.AlapertKSzolgok.Eleme(sKsz) Then
                retVal.Add(sKsz)
            End If
        Next
        Return retVal
    End Function

End Class

''' <summary>
''' Tree node that either has no children (leaf) or keeps children in a dictionary keyed by "#" plus
''' the child's sValue.
''' </summary>
Public Class clsNewLeaf

    Public sValue As String
    Public iLevel As Short
    Public oValue2 As clsSzolgFeltetel

    ' root szinten fa vagy leaf
    ' !!!a dictionary key-je mindig string tipusu!!!
    Public colChildren As Dictionary(Of String, clsNewLeaf)
    Private mbLeaf As Boolean


    ''' <summary>
    ''' Error number raised by Add when it is called on a leaf.
    ''' </summary>
    Const HIBASZAM As Decimal = -2147211503D

    ''' <summary>
    ''' colChildren exists only for non-leaf nodes; for a leaf it stays Nothing, so the child
    ''' accessors check mbLeaf before touching it.
    ''' </summary>
    Public Sub New(ByVal bLeaf As Boolean)
        ' ha bLeaf, akkor nem hozunk letre childrent, vagyis colchildren Nothing lesz
        ' ha nem bLeaf, akkor letrehozunk egy dictionary-t
        If Not bLeaf Then
            colChildren = New Dictionary(Of String, clsNewLeaf)
        End If
        mbLeaf = bLeaf
    End Sub

    Public Function IsLeaf() As Boolean
        IsLeaf = mbLeaf
    End Function


    Public Sub Add(ByRef oObj As clsNewLeaf)
        On Error GoTo M_Err

        ' leaf csomóponthoz nem lehet childot hozzáadni
        ' a childek maguk is lehetnek fa strukturák (rekurzív)
        If mbLeaf Then Err.Raise(HIBASZAM, Err.Source, "Ez nem lehetséges!")

        ' A child whose sValue already exists makes Dictionary.Add raise, and the handler below
        ' re-raises that error with the class and method name prefixed.
        colChildren.Add("#" & oObj.sValue, oObj)
        Exit Sub

M_Err:
        ' Re-raises with the original number and source and prefixes the description with the type
        ' name, so callers see which node method failed.
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & "Add Sub } " & Err.Description)

    End Sub

    ''' <summary>
    ''' The number is turned into text, so ChildI(3) and ChildS("3") reach the same child; a leaf or
    ''' a missing key gives Nothing.
    ''' </summary>
    Public Function ChildI(iInd As Short) As clsNewLeaf
        On Error GoTo M_Err

        If mbLeaf Then ChildI = Nothing : Exit Function

        ChildI = mExItem("#" & CStr(iInd))

        Exit Function

M_Err:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".ChildI } " & Err.Description)
    End Function

    Public Function ChildS(sInd As String) As clsNewLeaf
        On Error GoTo M_Err

        If mbLeaf Then ChildS = Nothing : Exit Function

        ChildS = mExItem("#" & sInd)

        Exit Function

M_Err:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".ChildS } " & Err.Description)
    End Function


    ''' <summary>
    ''' Returns Nothing instead of raising when the key is absent.
    ''' </summary>
    Private Function mExItem(sKey As String) As clsNewLeaf
        If colChildren.ContainsKey(sKey) Then
            mExItem = colChildren(sKey)
        Else
            mExItem = Nothing
        End If
    End Function

End Class

    ''' <summary>
    ''' A pair of delivery place and extra text with value equality, so it can serve as a dictionary
    ''' or set key.
    ''' </summary>
    Public Structure clsKezbHelyExtra
        Public sKezbHely As String
        Public sExtra As String
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' A boxed value of any other type, or Nothing, is never equal. The VB string
            ' comparison treats Nothing and "" as equal, which matches the hash code treating both
            ' as zero.
            If Not TypeOf obj Is clsKezbHelyExtra OrElse obj Is Nothing Then Return False
            Dim tmp = DirectCast(obj, clsKezbHelyExtra)
            If tmp.sExtra = sExtra AndAlso tmp.sKezbHely = sKezbHely Then Return True
            Return False
        End Function

        ''' <summary>
        ''' XOR of the two string hashes, where a null or empty part contributes zero; for example,
        ''' both fields empty gives 0.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim h As Integer = 0
            If Not String.IsNullOrEmpty(sKezbHely) Then h = sKezbHely.GetHashCode()
            If Not String.IsNullOrEmpty(sExtra) Then h = h Xor sExtra.GetHashCode()
            Return h
        End Function

        ''' <summary>
        ''' Formats as the place, then "#", then the extra text; a missing field leaves its side of
        ''' "#" empty.
        ''' </summary>
        Public Overrides Function ToString() As String
        Return String.Format("{0}#{1}", sKezbHely, sExtra)
    End Function
End Structure

End Namespace
