' Derives from clsDALVORIXBase and holds the rules for one consignment: weight, delivery place,
' storage time, extra handling and the set of special services. Setters return an empty string on
' success or a resource message on failure. The base fee flows from AlapdijSzamitas through
' BAlapDijszamitas, KulondijSzamitas settles special-service fees, and Porto and UpdateAzonosito
' read the results. Many values come from the owning shipment oSzallitmany, so it must be set
' before those members are read. The delivery place in msKezbesitesHelye and the extra flag in
' msExtraKezeles are mirrored into IgenybevettSzolg.Feltetel, and the setters keep both in step.
Imports ClsStr1.POB

Namespace DralaTo
Partial Public Class clsUzletiCsomag
    Inherits clsDALVORIXBase

    ''' <summary>
    ''' Weight limit written by the tariff lookup in BAlapDijszamitas; it stays 0 until a base fee
    ''' has been calculated and is exposed through SulyHatar and DijTenyezo.
    ''' </summary>
    Private mdSulyHatar As Decimal

    ''' <summary>
    ''' Value limit passed to the same tariff lookup as mdSulyHatar.
    ''' </summary>
    Private mdErtekHatar As Decimal

    ''' <summary>
    ''' Extra handling mode, "", "0" or "1"; SetExtraKezeles changes it only after
    ''' IgenybevettSzolg.Feltetel has accepted the value.
    ''' </summary>
    Private msExtraKezeles As String

    ''' <summary>
    ''' Base tariff before the multiplier fee is added, recorded by BAlapDijszamitas and reported
    ''' through DijTenyezo.
    ''' </summary>
    Private KedvezmenyNelkuliAlapdij As Decimal

    ''' <summary>
    ''' True when extra handling is set and really needed. The mode is briefly switched to "0", and
    ''' each taken special service is checked against the condition set. The mode is then put back
    ''' to "1". The result is False only when every service still passes without extra handling. If
    ''' the switch to "0" is refused, the result is True.
    ''' </summary>
    Public ReadOnly Property IsExtraIgenybeveve() As Boolean
        Get
            ' Any value other than "1", including an empty string, means extra handling is not
            ' taken.
            If ("1" = msExtraKezeles) Then
                If "" = SetExtraKezeles("0") Then
                    Dim eredmeny As String = ""
                    'Ellenőrizzük, hogy extra kezelés nélkül is teljesülnek-e a különszolgáltatások feltételei
                    For Each kszolg As clsIgKulonSzolg In IgenybevettKSzolgok.Values
                        ' The second argument is passed as 0 for every service, and the first
                        ' failing service stops the loop.
                        If Not Feltetel.Check(kszolg.KulonSzolg.sKSzolgId, 0) Then
                            eredmeny = "NEM JÓÓÓ"
                            Exit For
                        End If
                    Next
                    If "" = eredmeny Then
                        SetExtraKezeles("1")
                        ' Assigning to the property name sets the return value, so the getter
                        ' returns False here after restoring "1".
                        IsExtraIgenybeveve = False
                    Else
                        'Ha nem teljesülnek a feltételek, az extra kezelés marad
                        SetExtraKezeles("1")
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Get
    End Property

    Protected Friend Overrides Sub UpdateEntity()
        ' IsExtra is only updated when the shipment is an DALVORIX shipment. Otherwise the entity keeps
        ' its previous value.
        If oSzallitmany IsNot Nothing AndAlso TypeOf oSzallitmany Is clsDALVORIXSzallitmany Then
            ' The shipment's flag is copied onto the entity, so an entity update must follow any
            ' change to the shipment's extra handling.
            moEntity.IsExtra = DirectCast(oSzallitmany, clsDALVORIXSzallitmany).bExtraKezeltSzallitmany
        End If
    End Sub

    Public ReadOnly Property bPostaszolgalati() As Boolean
        Get
            ' Derived from the agreement on every read and not cached, so it follows later changes
            ' to the agreement.
            Return isMegallapodasPostaSzolgalati()
        End Get
    End Property


    ''' <summary>
    ''' A zero weight is rejected unless the item is inverse. Otherwise the base class validates and
    ''' stores the weight. When value declaration is then required and K_ENY is not taken, the
    ''' message names the weight threshold read from the K_ENY service parameters.
    ''' </summary>
    Public Overrides Function SetSuly(ByRef dSuly As Decimal) As String
        Dim sResult As String = ""

        If 0 = dSuly AndAlso Not isInverz() Then
            sResult = ClsResManager.GetString(68)
        Else
            ' dSuly is passed on by reference, so the base class may change the caller's value.
            sResult = MyBase.SetSuly(dSuly)
            If "" = sResult AndAlso ErtNyilvSzukseges() Then
                Try
                    ' A parameter lookup that throws is turned into a returned message rather than
                    ' passed on.
                    If Not IgenybevettKSzolgok.Eleme("K_ENY") Then
                        sResult = String.Format(ClsResManager.GetString(83), clsPBFGlobal.GetSzolgParam("K_ENY", "A_175", "sulytol_kotelezo").ToString())
                    End If
                Catch ex As Exception
                    sResult = ex.Message
                End Try
            End If
        End If

        SetSuly = sResult
    End Function

    ''' <summary>
    ''' Only the listed place codes are accepted. The new place is first pushed into the condition
    ''' set, then every taken special service must still be available. If any one is not, the
    ''' condition set is reset to the old place and msKezbesitesHelye keeps its previous value.
    ''' </summary>
    Public Overrides Function SetKezbesitesHelye(ByVal sKezbHely As String) As String
        Select Case sKezbHely
            Case "", "RA", "HA", "PM", "PP", "CS"
                If IgenybevettSzolg.Feltetel.SetKezbesitesiMod(sKezbHely) Then
                    'Ha valamelyik igénybevett különszolgáltatás az új kézbesítési hellyel nem vehető igénybe,
                    'akkor a korábbi kézbesítési hely marad
                    For Each Szolg As clsIgKulonSzolg In IgenybevettKSzolgok.Values
                        If Not Szolg.Igenybeveheto Then
                            ' msKezbesitesHelye still holds the previous place here, so the
                            ' condition set is restored to it. This relies on the field and the
                            ' condition set being in step before the call.
                            IgenybevettSzolg().Feltetel.SetKezbesitesiMod(msKezbesitesHelye)
                            Return ClsResManager.GetString(84)
                        End If
                    Next
                    ' The field is written only after all services pass. For example, switching
                    ' from "HA" to "RA" while a service unavailable at "RA" is taken returns the
                    ' message and leaves "HA" in place.
                    msKezbesitesHelye = sKezbHely
                    Return ""
                Else
                    Return ClsResManager.GetString(85)
                End If

            Case Else
                'Érvénytelen, nem értelmezett kézbesítési hely.
                Return ClsResManager.GetString(86)
        End Select
    End Function

    ''' <summary>
    ''' Accepts "", "1" or "0". The mode is stored only when IgenybevettSzolg.Feltetel accepts it,
    ''' so the field and the condition set change together.
    ''' </summary>
    Private Function SetExtraKezeles(ByVal sExtra As String) As String
        Select Case sExtra
            Case "", "1", "0"
                If IgenybevettSzolg.Feltetel.SetExtraKezeles(sExtra) Then
                    msExtraKezeles = sExtra
                    Return ""
                Else
                    Return ClsResManager.GetString(87)
                End If
            Case Else
                'Érvénytelen, nem értelmezett extra kezelési mód.
                Return ClsResManager.GetString(88)
        End Select
    End Function
    Public ReadOnly Property sExtraKezeles As String
        Get
            sExtraKezeles = msExtraKezeles
        End Get
    End Property


    ''' <summary>
    ''' An empty value removes K_ORZ. Any other value must appear in the comma-separated list held
    ''' in the base service parameter "orz_ido_" plus the delivery place. K_ORZ is added if missing
    ''' and its value is set. For a positive value, services that cannot go together with storage
    ''' are removed, and K_INV blocks the change.
    ''' </summary>
    Public Overrides Function SetOrzido(ByVal newValue As String) As String
        Dim sErrorMessage As String = ""
        Dim sVezerHiba As String = ""
        Dim oKSz As clsKulonszolg

        Try
            Select Case newValue
                Case ""
                    '(K_ORZ)Csomag-őrzés: nincs
                    If Not Me("K_ORZ") Is Nothing Then
                        ' The K_ORZ definition is looked up for the current base service, because
                        ' removal needs the catalogue object and not the taken instance.
                        oKSz = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_ORZ", sErrorMessage)
                        If "" = sErrorMessage AndAlso Not oKSz Is Nothing Then
                            sErrorMessage = EltavolitKSzolgot(oKSz)
                        End If
                    End If

                Case Else
                    '(K_ORZ)Csomag-őrzés: van
                    If Not sKezbesitesHelye = "" Then
                        'Az őrzési időnek a kézbesítési helyhez megadott értékek között kell lennie
                        Dim orzido_valt As String = Replace(SzolgValtozat.AlapSzolg.GetParam("orz_ido_" & sKezbesitesHelye), " ", "")
                        ' Spaces are stripped before splitting. For example, a parameter of "5,
                        ' 10" becomes "5,10", so "10" is accepted, while "7" or an empty list
                        ' returns the message.
                        If orzido_valt = "" OrElse Array.IndexOf(orzido_valt.Split(","c), newValue) <= -1 Then
                            Return ClsResManager.GetString(66)
                        End If

                        If Me("K_ORZ") Is Nothing Then
                            oKSz = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_ORZ", sErrorMessage)
                            If "" = sErrorMessage AndAlso Not oKSz Is Nothing Then
                                ' The "EUVOROKLES" parameter lets UjKulonszolg add an "S" kind
                                ' service even when the item is not a leader.
                                sErrorMessage = UjKulonszolg(oKSz, "EUVOROKLES")
                            End If
                        End If

                        If sErrorMessage = "" Then
                            Dim oKont As clsIgKulonSzolg = Me("K_ORZ")
                            If Not oKont Is Nothing Then
                                oKont.sErtek = newValue
                                Dim oKSzolg As clsKulonszolg
                                ' This is a string comparison. "1" and "10" are greater than "0",
                                ' while "0" is not, so a zero storage time skips all removals.
                                If newValue > "0" Then
                                    If Not Me("K_ZSK") Is Nothing Then
                                        ' A leader item keeps K_ZSK and only records a message.
                                        ' Removal happens only for the other items.
                                        If Not isVezer Then
                                            oKSzolg = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_ZSK", sErrorMessage)
                                            If ("" = sErrorMessage) AndAlso Not oKSzolg Is Nothing Then
                                                sErrorMessage = EltavolitKSzolgot(oKSzolg)
                                            End If
                                        Else
                                            ' Leader messages go to sVezerHiba, and a later one
                                            ' overwrites an earlier one. It is returned only when
                                            ' no other error occurred.
                                            sVezerHiba = ClsResManager.GetString(89)
                                        End If
                                    End If
                                End If
                                If newValue > "0" Then
                                    If Not Me("K_ESZ") Is Nothing Then
                                        If Not isVezer Then
                                            oKSzolg = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_ESZ", sErrorMessage)
                                            If ("" = sErrorMessage) AndAlso Not oKSzolg Is Nothing Then
                                                sErrorMessage = EltavolitKSzolgot(oKSzolg)
                                            End If
                                        Else
                                            sVezerHiba = ClsResManager.GetString(90)
                                        End If
                                    End If
                                End If
                                If newValue > "0" Then
                                    If Not Me("K_AAA") Is Nothing Then
                                        If Not isVezer Then
                                            oKSzolg = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_AAA", sErrorMessage)
                                            If ("" = sErrorMessage) AndAlso Not oKSzolg Is Nothing Then
                                                sErrorMessage = EltavolitKSzolgot(oKSzolg)
                                            End If
                                        Else
                                            sVezerHiba = ClsResManager.GetString(91)
                                        End If
                                    End If
                                End If
                                ' K_EKE, K_EXT and K_RLC are removed whether or not the item is a
                                ' leader.
                                If newValue > "0" Then
                                    If Not Me("K_EKE") Is Nothing Then
                                        oKSzolg = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_EKE", sErrorMessage)
                                        If ("" = sErrorMessage) AndAlso Not oKSzolg Is Nothing Then
                                            sErrorMessage = EltavolitKSzolgot(oKSzolg)
                                        End If
                                    End If
                                End If
                                If newValue > "0" Then
                                    If Not Me("K_EXT") Is Nothing Then
                                        oKSzolg = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_EXT", sErrorMessage)
                                        If ("" = sErrorMessage) AndAlso Not oKSzolg Is Nothing Then
                                            sErrorMessage = EltavolitKSzolgot(oKSzolg)
                                        End If
                                    End If
                                End If
                                If newValue > "0" Then
                                    If Not Me("K_RLC") Is Nothing Then
                                        oKSzolg = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_RLC", sErrorMessage)
                                        If ("" = sErrorMessage) AndAlso Not oKSzolg Is Nothing Then
                                            sErrorMessage = EltavolitKSzolgot(oKSzolg)
                                        End If
                                    End If
                                End If
                                ' When K_INV is part of the default services, any positive storage
                                ' time is rejected. Otherwise it is rejected only while K_INV is
                                ' actually taken.
                                If AlapertKSzolgok.Eleme("K_INV") Then
                                    If newValue > "0" Then
                                        sErrorMessage = ClsResManager.GetString(92)
                                    End If
                                Else
                                    If newValue > "0" Then
                                        If Not Me("K_INV") Is Nothing Then
                                            sErrorMessage = ClsResManager.GetString(93)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        sErrorMessage = ClsResManager.GetString(86)
                    End If
            End Select
        Catch ex As Exception
            ' The wrapped exception prefixes the type and method name, and it carries the
            ' original's inner exception rather than the original itself.
            Throw New Exception(Me.GetType().ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "} " & ex.Message, ex.InnerException)
        End Try

        ' A removal or lookup error takes priority over the leader message.
        If sErrorMessage = "" Then sErrorMessage = sVezerHiba
        Return sErrorMessage
    End Function

    Public Sub New()
        KedvezmenyNelkuliAlapdij = 0
        mdSulyHatar = 0
    End Sub

    ''' <summary>
    ''' Init must run before the shipping mode is set, and the result of setting mode "F" is what
    ''' the caller receives.
    ''' </summary>
    Public Overrides Function Initialize(Optional ByVal sSzolgId As String = "") As String
        Init(sSzolgId, Me)
        Return SetSzallMod("F")
    End Function

    Public Overrides ReadOnly Property iOsszesitettRaklapDarabszam() As Long
        Get
            ' Like the other shipment-based totals below, this dereferences oSzallitmany without a
            ' check, so the item must already belong to a shipment.
            Return oSzallitmany.iOsszesitettRaklapDarabszam(Me, Me)
        End Get
    End Property

    Public Overrides ReadOnly Property dSzallitmanySuly() As Decimal
        Get
            Return oSzallitmany.dSzallitmanySuly(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property dSzallitasiDij() As Decimal
        Get
            ' The transport fee is counted only when cash on delivery is raised by the payment
            ' fee; otherwise it is 0.
            If Not bFizdijjalNoveltUV Then Return 0
            Return oSzallitmany.dSzallitasiDij(Me, Me)
        End Get
    End Property

    Public Overrides ReadOnly Property dEUtDij() As Decimal
        Get
            ' The same gate as dSzallitasiDij applies to the combined EU fee.
            If Not bFizdijjalNoveltUV Then Return 0
            Return oSzallitmany.dSzallitmanyOsszEUtDij(Me, Me)
        End Get
    End Property

    Public Overrides Function Igenybeveheto() As String
        ' Always returns an empty string, so this item type never reports a service as unavailable
        ' at this level.
        Return ""
    End Function
    Public ReadOnly Property SulyHatar() As Decimal
        Get
            SulyHatar = mdSulyHatar
        End Get
    End Property

    Public ReadOnly Property Relacio() As String
        Get
            ' Always "B", which DijTenyezo uses to decide what to return for the delivery place.
            Relacio = "B"
        End Get
    End Property

    ''' <summary>
    ''' Returns one fee factor as a string. Weight, weight limit and the undiscounted fee are
    ''' converted from numbers. Delivery time depends on whether K_IDO is taken, and the fee type is
    ''' "DB", "VEZ" or "KIS" in that order of precedence. Other factors come from the base class,
    ''' and errors are re-raised with the method name added to the description.
    ''' </summary>
    Public Overrides Function DijTenyezo(Optional ByVal eTenyezo As EDijTenyezo = EDijTenyezo.dtViszonylat) As String
        On Error GoTo err_
        Select Case eTenyezo
            Case EDijTenyezo.dtSuly
                DijTenyezo = CType(Suly, String)
            Case EDijTenyezo.dtSulyHatar
                DijTenyezo = CType(mdSulyHatar, String)
            Case EDijTenyezo.dtKezbHely
                ' With Relacio fixed at "B", this returns the stored delivery place.
                If Relacio = "K" Then
                    DijTenyezo = ""
                Else
                    DijTenyezo = msKezbesitesHelye
                End If
            Case EDijTenyezo.dtKezbIdo
                If Not Me("K_IDO") Is Nothing Then
                    Return "1 gar"
                Else
                    Return "1 stat"
                End If
            Case EDijTenyezo.dtKedvezmenyNelkuliAlapdij
                Return CType(KedvezmenyNelkuliAlapdij, String)
            Case EDijTenyezo.dtDijTipus
                If bDarabDij Then
                    Return "DB"
                ElseIf isVezer Then
                    Return "VEZ"
                Else
                    Return "KIS"
                End If
            Case Else
                Return MyBase.DijTenyezo(eTenyezo)
        End Select
        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, "DijTenyezo } " & Err.Description)
    End Function

    ''' <summary>
    ''' A postal-service agreement gets a base fee of 0. Otherwise the fee comes from the tariff by
    ''' weight. Either way the fee is written to IgenybevettSzolg.Alapdij. Failures surface as
    ''' exceptions from BAlapDijszamitas, so the returned string is always empty.
    ''' </summary>
    Public Overrides Function AlapdijSzamitas() As String
        Dim dAlapdij As Decimal

        If bPostaszolgalati Then
            'Ez nem vonatkozik a postaszolgálatira!
            dAlapdij = 0
        Else
            BAlapDijszamitas(Suly, dAlapdij)
        End If
        IgenybevettSzolg.Alapdij = dAlapdij
        Return ""
    End Function

    ''' <summary>
    ''' The base class prices every service first. Then only one fee is kept from each overlapping
    ''' pair: K_TER with K_TOR, and K_TOR with K_EKE. At "RA" K_TOR is always zeroed. Elsewhere the
    ''' higher fee is kept and the other is set to 0; for example, K_TER 300 and K_TOR 250 leaves
    ''' K_TOR at 0.
    ''' </summary>
    Public Overrides Function KulondijSzamitas() As Boolean
        If bPostaszolgalati Then
            Return True
        Else
            Dim kszTertivevenyes, kszTorveny, kszEke As clsKSzGeneral
            KulondijSzamitas = MyBase.KulondijSzamitas()

            ' If base pricing fails, no fees are adjusted and False is returned.
            If Not KulondijSzamitas Then
                Exit Function
            End If
            kszTertivevenyes = Me("K_TER")
            kszTorveny = Me("K_TOR")
            kszEke = Me("K_EKE")

            If Not kszTertivevenyes Is Nothing AndAlso Not kszTorveny Is Nothing Then
                Select Case sKezbesitesHelye
                    Case "RA"
                        kszTorveny.Dij = 0
                    Case Else
                        If kszTertivevenyes.Dij >= kszTorveny.Dij Then
                            kszTorveny.Dij = 0
                        Else
                            kszTertivevenyes.Dij = 0
                        End If
                End Select
            End If

            ' This pair runs after the first one. If K_TOR was already zeroed above, any K_EKE fee
            ' is at least 0 and wins, so K_TOR stays 0.
            If Not kszTorveny Is Nothing AndAlso Not kszEke Is Nothing Then
                Select Case sKezbesitesHelye
                    Case "RA"
                        kszTorveny.Dij = 0
                    Case Else
                        If kszEke.Dij >= kszTorveny.Dij Then
                            kszTorveny.Dij = 0
                        Else
                            kszEke.Dij = 0
                        End If
                End Select
            End If

        End If
    End Function

    Public Overrides ReadOnly Property isVezer() As Boolean
        Get
            Return oSzallitmany.isVezer(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property getDijTipus As String
        Get
            If bDarabDij Then
                Return "DARAB"
            ElseIf isVezer Then
                Return "CIMVEZ"
            Else
                Return "CIMKIS"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Like getDijTipus, but it also treats the item as piece-priced when the shipment parameter
    ''' asks for it. A leader at "HA" is priced as "DARAB" when the shipment's
    ''' VezerVagyokCsakRaklaposVanRajtamKivul check holds.
    ''' </summary>
    Public ReadOnly Property getDijTipusforDij As String
        Get
            If bDarabDij Or oSzallitmany.bDarabDijParameterAlapjan Then
                Return "DARAB"
            ElseIf isVezer Then
                If (sKezbesitesHelye = "HA") And VezerVagyokCsakRaklaposVanRajtamKivul() Then
                    Return "DARAB"
                Else
                    Return "CIMVEZ"
                End If
            Else
                Return "CIMKIS"
            End If
        End Get
    End Property

    Private Function VezerVagyokCsakRaklaposVanRajtamKivul() As Boolean
        Return oSzallitmany.VezerVagyokCsakRaklaposVanRajtamKivul(Me)
    End Function

    ''' <summary>
    ''' Builds the tariff request from the base service, relation and delivery place. At "RA" the
    ''' request carries the summed pallet count, and everywhere else it carries the weight. The
    ''' undiscounted tariff is recorded, then a multiplier fee is added for home delivery of more
    ''' than one piece. The total is returned through vdDij.
    ''' </summary>
    Private Function BAlapDijszamitas(ByRef vlSuly As Int32, ByRef vdDij As Decimal) As String
        Try
            Dim sclsAlapszolgDij As New ClsStr1.sclsAlapszolgDij
            With sclsAlapszolgDij
                .sSzolg = IgenybevettSzolg.AlapSzolg.sSzolgId
                .sVszlt = Viszonylat
                If sKezbesitesHelye = "RA" Then
                    .sMenny = iOsszesitettRaklapDarabszam
                Else
                    .sSulyhatarok = Suly
                End If
                .sKezbHely = msKezbesitesHelye
            End With
            Dim dKedvezmenyNelkuliTarifa As Decimal
            clsPBFGlobal.AlapszolgDij(Me, sclsAlapszolgDij, dKedvezmenyNelkuliTarifa, mdErtekHatar, mdSulyHatar)
            ' Recorded before the multiplier fee is added, so KedvezmenyNelkuliAlapdij never
            ' includes it.
            KedvezmenyNelkuliAlapdij = dKedvezmenyNelkuliTarifa
            'Házhoz kézbesítésnél, ha a szállítmányban több darab van, a szorzós díj is hozzáadódik
            If oSzallitmany.dSzallitmanyDarab(Me) > 1 AndAlso sKezbesitesHelye = "HA" Then
                Try
                    Dim sclsSzorzosDij As New ClsStr1.sclsSzorzosDij
                    With sclsSzorzosDij
                        .sSzolg = IgenybevettSzolg.AlapSzolg.sSzolgId
                        .sSzolgCsopKod = IgenybevettSzolg.AlapSzolg.sSzolgId
                        .sRelacio = DijTenyezo(EDijTenyezo.dtRelacio)
                    End With
                    ' The multiplier lookup starts from the recorded undiscounted fee, and what it
                    ' leaves in dSzorzosDij is added to the tariff.
                    Dim dSzorzosDij As Decimal = KedvezmenyNelkuliAlapdij
                    clsPBFGlobal.SzorzosDij(Me, sclsSzorzosDij, dSzorzosDij)
                    dKedvezmenyNelkuliTarifa = dKedvezmenyNelkuliTarifa + dSzorzosDij
                Catch eSzorzo As Exception
                    ' If the first multiplier lookup throws, it is retried with sTipus "2". If
                    ' that also throws, the base tariff is used without a multiplier.
                    Try
                        Dim sclsSzorzosDij As New ClsStr1.sclsSzorzosDij
                        With sclsSzorzosDij
                            .sSzolg = IgenybevettSzolg.AlapSzolg.sSzolgId
                            .sSzolgCsopKod = IgenybevettSzolg.AlapSzolg.sSzolgId
                            .sRelacio = DijTenyezo(EDijTenyezo.dtRelacio)
                            .sTipus = "2"
                        End With
                        Dim dSzorzosDij As Decimal = KedvezmenyNelkuliAlapdij
                        clsPBFGlobal.SzorzosDij(Me, sclsSzorzosDij, dSzorzosDij)
                        dKedvezmenyNelkuliTarifa = dKedvezmenyNelkuliTarifa + dSzorzosDij
                    Catch eSzorzo2 As Exception
                    End Try
                End Try

            End If
            vdDij = dKedvezmenyNelkuliTarifa
            sclsAlapszolgDij = Nothing
            Return ""
        Catch ex As Exception
            ' Only the message is kept, prefixed with the type name and method name.
            Throw New Exception(TypeName(Me) & ".BAlapdijSzamitas } " & ex.Message)
        End Try
    End Function

    Public Overrides Function FizdijSzamitas(Optional ByVal vbPortohoz As Boolean = False) As String
        On Error GoTo err_
        ' Passes through to the base calculation; vbPortohoz True prices for postage, as Porto
        ' uses it.
        FizdijSzamitas = MyBase.FizdijSzamitas(vbPortohoz)
        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, "FizdijSzamitas } " & Err.Description)
    End Function

    Public ReadOnly Property bDarabDij() As Boolean
        Get
            Return oSzallitmany.bDarabDij(Me)
        End Get
    End Property

    ''' <summary>
    ''' The base class decides first. Piece-priced items keep its answer. Otherwise a service of
    ''' kind "0" is offered only to a leader item.
    ''' </summary>
    Protected Overloads Overrides ReadOnly Property ValaszthatoKSzolg(ByVal oKulonszolg As clsKulonszolg) As Boolean
        Get
            ValaszthatoKSzolg = MyBase.ValaszthatoKSzolg(oKulonszolg)

            If Not ValaszthatoKSzolg OrElse bDarabDij Then
                Exit Property
            End If

            Select Case oKulonszolg.sCimDijKisero
                Case "0"
                    If Not isVezer Then
                        ValaszthatoKSzolg = False
                    End If
                Case "1", "S"
                Case Else
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Refuses to remove K_ENY while value declaration is required, and K_PSZ under a
    ''' postal-service agreement. For items that are not piece-priced, an "S" kind service can be
    ''' removed by a non-leader only with the "EUVOROKLES" parameter. Everything else goes to the
    ''' base class.
    ''' </summary>
    Public Overrides Function KulonszolgTorol(ByVal oKulonszolg As clsKulonszolg, Optional ByVal sParam As String = "") As String
        Select Case oKulonszolg.sKSzolgId
            Case "K_ENY"
                If ErtNyilvSzukseges() Then
                    Return String.Format(ClsResManager.GetString(67), oKulonszolg.sNev)
                End If
            Case "K_PSZ"
                If bPostaszolgalati Then
                    'Postaszolgálat eltávolítása nem megengedett művelet!
                    Return ClsResManager.GetString(94)
                End If
        End Select
        If Not bDarabDij Then
            Select Case oKulonszolg.sCimDijKisero
                Case "0"
                Case "1"
                Case "S"
                    If Not isVezer And sParam <> "EUVOROKLES" Then
                        Return String.Format(ClsResManager.GetString(95), oKulonszolg.sNev)
                    Else
                        If isVezer Then
                        End If
                    End If
            End Select
        End If
        Return MyBase.KulonszolgTorol(oKulonszolg, sParam)

    End Function

    ''' <summary>
    ''' Decides whether a service can be offered. First the delivery place and extra mode must allow
    ''' it. Then kinds "0" and "S" need a leader unless the item is piece-priced. K_MSZ and K_DU
    ''' need a postcode that passes CheckKezbPh, storage-conflicting services are refused while a
    ''' storage time is set, and K_PSZ needs a postal-service agreement.
    ''' </summary>
    Public Overrides Function ValaszthatoKulonszolgEllenorzes(ByRef xoKsz As clsKulonszolg) As Boolean
        Dim sModosit As String = ""

        Dim sKSzolgId As String = xoKsz.sKSzolgId
        Dim sSzolgCsopKod As String = xoKsz.sSzolgCsopKod
        Dim KSzol As clsKezbHelyExtra

        KSzol.sKezbHely = sKezbesitesHelye
        KSzol.sExtra = msExtraKezeles

        ' The struct carries the current place and extra mode, so the answer depends on the
        ' setters having been called first.
        If Not clsPBFGlobal.IsKszolgErtelmezettKezbHelyExtraEseten(sKSzolgId, sSzolgCsopKod, KSzol) Then
            Return False
        Else
            If String.IsNullOrEmpty(sModosit) Then
                If Not bDarabDij Then
                    Select Case xoKsz.sCimDijKisero
                        Case "0"
                            If Not isVezer Then
                                Return False
                            End If
                        Case "1"
                        Case "S"
                            If Not isVezer Then
                                Return False
                            End If
                        Case Else

                    End Select
                End If

                Select Case xoKsz.sKSzolgId
                    Case "K_MSZ", "K_DU"
                        'Elfogadó postahely
                        If Iranyitoszam Is Nothing Then
                            Return False
                        Else
                            Return (CheckKezbPh(Iranyitoszam, xoKsz.sKSzolgId) = "")
                        End If
                    Case "K_ZSK", "K_ESZ", "K_EKE", "K_AAA", "K_INV"
                        If OrzIdo() > "0" Then
                            Return False
                        End If

                    Case "K_PSZ"
                        'Postaszolgálat
                        If Not bPostaszolgalati Then Return False
                    Case "K_CSE"
                        ' K_CSE is checked by really adding it and removing it again on success,
                        ' so this check changes the service set while it runs.
                        If Not UjKulonszolg(xoKsz) = "" Then
                            Return False
                        Else
                            KulonszolgTorol(xoKsz)
                        End If
                    Case Else
                End Select

                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Mirrors the offer checks before the base class adds the service. Address-class rules apply
    ''' first, then postcode and storage-time conflicts, where K_RLC and K_EXT are also blocked.
    ''' K_PSZ needs a postal-service agreement. After a successful K_UVT add, its document type is
    ''' set from the shipment's cash-on-delivery payment mode.
    ''' </summary>
    Public Overrides Function UjKulonszolg(ByVal oKulonszolg As clsKulonszolg, _
                                Optional ByVal sParam As String = "") As String
        On Error GoTo err_
        Dim sErrorMessage As String = ""
        If Not bDarabDij Then
            Select Case oKulonszolg.sCimDijKisero
                Case "0"
                    If Not isVezer Then
                        Return String.Format(ClsResManager.GetString(96), oKulonszolg.sNev)
                    End If
                Case "1"
                Case "S"
                    If Not isVezer And sParam <> "EUVOROKLES" Then
                        Return String.Format(ClsResManager.GetString(97), oKulonszolg.sNev)
                    Else
                        If isVezer Then
                        End If
                    End If
            End Select
        End If

        Select Case oKulonszolg.sKSzolgId
            Case "K_MSZ", "K_DU"
                If Not Iranyitoszam Is Nothing Then
                    sErrorMessage = CheckKezbPh(Iranyitoszam, oKulonszolg.sKSzolgId)
                Else
                    sErrorMessage = ClsResManager.GetString(98)
                End If
            Case "K_ZSK", "K_ESZ", "K_EKE", "K_AAA", "K_INV", "K_RLC", "K_EXT"
                If OrzIdo() > "0" Then
                    sErrorMessage = String.Format(ClsResManager.GetString(99), oKulonszolg.sNev)
                End If
            Case "K_PSZ"
                If Not bPostaszolgalati Then
                    sErrorMessage = String.Format(ClsResManager.GetString(100), oKulonszolg.sNev)
                End If
            Case Else
        End Select
        ' The base add is skipped for K_MSZ or K_DU without a postcode, so the message set above
        ' is returned.
        If sErrorMessage = "" AndAlso Not ((oKulonszolg.sKSzolgId = "K_MSZ" Or oKulonszolg.sKSzolgId = "K_DU") And Iranyitoszam Is Nothing) Then
            sErrorMessage = MyBase.UjKulonszolg(oKulonszolg, sParam)
        End If

        If sErrorMessage = "" AndAlso oKulonszolg.sKSzolgId = "K_UVT" AndAlso Not Me("K_UVT") Is Nothing Then
            DirectCast(Me("K_UVT"), clsKSzUVT).SetBizTipus(moSzallitmany.UVFizmod)
        End If
        UjKulonszolg = sErrorMessage

        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & " UjKulonszolg } " & Err.Description)
    End Function

    ''' <summary>
    ''' Base agreement data is applied first, and its message stops processing. The extra mode then
    ''' follows the agreement, where anything other than "1" means "0". Under a postal-service
    ''' agreement K_PSZ is added if missing. Only the lookup's message is returned, not the add's.
    ''' </summary>
    Public Overrides Function SetMegallapodasFuggoAdatok(oMegallapodas As ClsStr1.sclsMegallapodas) As String
        Dim sHibauzenet As String = ""
        Try
            sHibauzenet = MyBase.SetMegallapodasFuggoAdatok(oMegallapodas)
            If "" <> sHibauzenet Then Return sHibauzenet

            If "1" = oMegallapodas.sExtra Then
                SetExtraKezeles("1")
            Else
                SetExtraKezeles("0")
            End If

            If bPostaszolgalati AndAlso Me("K_PSZ") Is Nothing Then
                Dim oKSz As clsKulonszolg = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_PSZ", sHibauzenet)
                If Not oKSz Is Nothing Then _
                UjKulonszolg(oKSz)
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType().ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "} " & ex.Message, ex.InnerException)
        End Try
        Return sHibauzenet
    End Function

    ''' <summary>
    ''' The postcode record is loaded before the base class stores it, and a taken K_MSZ or K_DU is
    ''' checked against it. K_MSZ is checked in preference when both are taken. Any exception
    ''' becomes the returned message.
    ''' </summary>
    Public Overrides Function SetIranyitoszam(ByRef irsz As String) As String
        Dim sHiba As String = ""
        Try
            Dim oIranyitoszam As New ClsStr1.sclsIranyitoszam With {.sIrsz = irsz}
            oIranyitoszam.Retrieve(True)
            'Irányítószámhoz kötött különszolgáltatások ellenőrzése (K_MSZ, K_DU)
            If IgenybevettKSzolgok.Eleme("K_MSZ") Then
                sHiba = CheckKezbPh(oIranyitoszam, "K_MSZ")
            ElseIf IgenybevettKSzolgok.Eleme("K_DU") Then
                sHiba = CheckKezbPh(oIranyitoszam, "K_DU")
            End If
            If sHiba = "" Then
                sHiba = MyBase.SetIranyitoszam(irsz)
            End If
        Catch ex As Exception
            sHiba = ex.Message
        End Try
        Return sHiba
    End Function

    ''' <summary>
    ''' With K_BER taken, fees are recalculated for postage and the service fee becomes the porto.
    ''' For items that are neither piece-priced nor leaders, the K_BER fee read before the
    ''' recalculation is subtracted. Fees are then recalculated normally so the stored values are
    ''' restored.
    ''' </summary>
    Public Overrides Function Porto() As Decimal
        ' Porto stays 0 without K_BER or when the porto calculation reports a message. An
        ' exception is passed on to the caller.
        Porto = 0
        Try
            If Not Me("K_BER") Is Nothing Then
                ' Read before FizdijSzamitas(True) so the normal K_BER fee is subtracted, not the
                ' postage-mode one.
                Dim dKulonij As Decimal = Me("K_BER").FizDij
                If FizdijSzamitas(True) = "" Then
                    Porto = IgenybevettSzolg.FizDij

                    If Not bDarabDij() And Not oSzallitmany.bDarabDijParameterAlapjan Then
                        If isVezer Then
                            'VEZÉR
                        Else
                            If sKezbesitesHelye = "RA" Then
                            End If
                            Porto = Porto - dKulonij
                        End If
                    End If
                    FizdijSzamitas(False)
                End If
            End If
        Catch ex As Exception
            ' Normal fees are restored before the exception is wrapped and passed on.
            FizdijSzamitas(False)
            Throw New Exception(Me.GetType().ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "} " & ex.Message, ex)

        End Try
    End Function

    ''' <summary>
    ''' Builds the item identifier by concatenating six parts: a two-letter prefix, the agreement's
    ''' sDME code, the 7-digit sequence with its check digit, a 3-digit piece count, a postcode and
    ''' a 6-digit cash-on-delivery amount. The result is stored in msAzonosito and returned.
    ''' </summary>
    Public Overrides Function UpdateAzonosito(ByVal iSorszam As Int64) As String
        Dim sVarazsito As String = ""
        Dim sTobbjegyuBetuJel As String = ""
        Dim slSorszam As String = ""
        Dim sDrb As String = ""
        Dim sUVOsszeg As String = ""
        Dim sIranyitoSzam As String

        ' K_INV gives "PI". Otherwise a K_UVT of type "UV_AT" gives "PB", any other K_UVT gives
        ' "PK", and no K_UVT gives "PN".
        If Not Me("K_INV") Is Nothing Then
            sVarazsito = "PI"
        Else
            Dim oKUVT As clsKSzUVT = Me("K_UVT")
            If Not oKUVT Is Nothing Then
                If oKUVT.BizTipus = "UV_AT" Then
                    sVarazsito = "PB"
                Else
                    sVarazsito = "PK"
                End If
            Else
                sVarazsito = "PN"
            End If
        End If

        sTobbjegyuBetuJel = oMegallapodas.sDME

        'Sorszám 7 jegyen, utána az ellenőrző szám
        slSorszam = iSorszam.ToString.PadLeft(7, "0"c)
        ' For example, sequence 123 becomes "0000123" followed by the check digit computed from
        ' those seven characters.
        slSorszam &= clsPBFGlobal.GetCdvFromRagszam(slSorszam).ToString

        'Darabszám 3 jegyen
        If getDijTipus = "DARAB" Then
            ' Piece-priced items always use "001". Items in a handled shipment use the shipment's
            ' piece count padded to three digits, and the rest use "000".
            sDrb = "001"
        ElseIf bSzallitmanyKezelt Then
            sDrb = oSzallitmany.dSzallitmanyDarab(Me).ToString.PadLeft(3, "0"c)
        Else
            sDrb = "000"
        End If

        sIranyitoSzam = ""
        If Not Me("K_INV") Is Nothing Then
            'Inverz küldeménynél a feladó irányítószáma
            sIranyitoSzam = GetFelado.sIrsz
        Else
            'Minden más esetben a címzett irányítószáma
            sIranyitoSzam = GetCimzett.sIrsz
        End If

        'Utánvételi összeg 6 jegyen
        If dUVOsszeg > 999999 Then
            sUVOsszeg = "000000"
        Else
            ' The "#" format rounds to a whole number and gives an empty string for 0. So 1500
            ' becomes "001500", 0 becomes "000000", and amounts above 999999 are also written as
            ' "000000".
            sUVOsszeg = dUVOsszeg.ToString("#").PadLeft(6, "0"c)
        End If

        msAzonosito = String.Format("{0}{1}{2}{3}{4}{5}", sVarazsito, sTobbjegyuBetuJel, slSorszam, sDrb, sIranyitoSzam, sUVOsszeg)

        Return msAzonosito
    End Function

    ''' <summary>
    ''' Value declaration is required when the base class says so, or when the weight exceeds the
    ''' threshold decoded from the K_ENY service parameters. For example, with a threshold of 20, a
    ''' weight of 25 requires it and a weight of 20 does not.
    ''' </summary>
    Public Overrides Function ErtNyilvSzukseges() As Boolean
        Dim bEredmeny As Boolean = MyBase.ErtNyilvSzukseges()
        If Not bEredmeny Then
            Dim decErtekHatar As Decimal
            Dim bError As Boolean = False
            decErtekHatar = clsPOBCoder.decodeDecimal(clsPBFGlobal.GetSzolgParam("K_ENY", "A_175", "sulytol_kotelezo"), bError)

            If (Suly > decErtekHatar) Then
                bEredmeny = True
            End If
        End If
        ErtNyilvSzukseges = bEredmeny
    End Function

End Class
End Namespace
