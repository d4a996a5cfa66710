' Holds an amount for an extra service attached to a parent service (IgSzolg), validates it, and
' feeds it into handling-mode and fee calculation. SetOsszeg is the only writer of the stored
' amount. It checks the value against the parent's Feltetel limits and several service-specific
' rules, returning an empty string on success or a resource message on rejection. SetEgyseg sets
' sEgyseg, which SetOsszeg reads for unit conversion, so the unit must be set before the amount.
' KezelesiMod and DijSzamitas then read the stored amount, and Igenybevesz presets it for one
' service group.
Option Explicit On

Imports ClsStr1
Imports ClsStr1.POB

Namespace DralaTo

    Public Class clsKSzENY
        Inherits clsIgKulonSzolg

        Private Const csKSzENY As String = "KSzENY"
        Private Const csOsszeg As String = "Osszeg"
        Private Const csDokumentum As String = "Dokumentum"
        Private Const csParent As String = "Parent"
        Private Const csMegjegyzes As String = "Megjegyzes"
        Private Const csENYEgyseg As String = "Egyseg"

        ''' <summary>
        ''' Selects the reduced variant in the stepped fee ("1"/"0") and turns on the ErtekHatar
        ''' limit check in SetOsszeg.
        ''' </summary>
        Private mbDokumentum As Boolean = False
        ''' <summary>
        ''' Only read through ErtekHatar and handed to the fee routines in DijSzamitas; while it is
        ''' zero, the limit check in SetOsszeg is skipped.
        ''' </summary>
        Private mdErtekHatar As Decimal = Decimal.Zero
        Private msMegjegyzes As String = ""
        Private mdOsszeg As Decimal = Decimal.Zero

#Region "Property"
        ''' <summary>
        ''' Returns an empty string when the amount is accepted and stored, otherwise a user
        ''' message; on rejection mdOsszeg keeps its previous value.
        ''' </summary>
        Public Function SetOsszeg(ByVal vdOsszeg As Decimal) As String
            On Error GoTo Err_
            Dim lKulsz As String = ""
            Dim lMinErtek As Decimal
            Dim lMaxErtek As Decimal
            Dim lOsszeg As Decimal
            Dim ldArfoly As Decimal

            lOsszeg = vdOsszeg

            ' In DTS the limits are checked on the converted value, but mdOsszeg still stores the
            ' raw input. Example: input 100 with DTS_arfoly 2 checks 50 and stores 100.
            If Me.sEgyseg = "DTS" Then ' ha dts-ben akarjuk megadni az összeget akkor ki kell számulni belőle az árfolyamon, hogy forintba viszonyítsuk a limitert
                Dim sTmp As String = clsPBFGlobal.GetSzolgParam(KulonSzolg.sKSzolgId, "", "DTS_arfoly")
                If sTmp = "" Then
                    Return "Nincs meg a DTS átváltási paraméter!"
                End If
                ldArfoly = CDec(sTmp)
                lOsszeg = vdOsszeg / ldArfoly
            End If

            ' Uses the unconverted input. Example: Dokumentum on, ErtekHatar 5000, input 6000
            ' returns message 17 before Feltetel is consulted.
            If mbDokumentum And Me.ErtekHatar > 0 And vdOsszeg > Me.ErtekHatar Then
                SetOsszeg = String.Format(clsResManager.GetString(17), LCase$(KulonSzolg.sNev), CStr(Me.ErtekHatar))
                Exit Function
            End If

            ' Feltetel decides whether the value is inside its range; only an accepted value goes
            ' on to the service-specific rules below.
            If IgSzolg.IgenybevettSzolg.Feltetel.SetErtek(lOsszeg, KulonSzolg.sKSzolgId) Then
                lKulsz = ""

                ' For this base service and relation "B", an attached K_LEZ service sets a floor.
                ' Example: plezaras_erthatar 20000 rejects 20000 or less with message 18.
                If IgSzolg.AlapSzolg.sSzolgId = "A_121_CSG" And IgSzolg.Relacio = "B" Then
                    Dim lKSZLEZ As clsIgKulonSzolg
                    Dim lCsomSzolgKerlezar As Long

                    lKSZLEZ = IgSzolg.Item("K_LEZ")
                    If Not lKSZLEZ Is Nothing Then
                        lCsomSzolgKerlezar = lKSZLEZ.KulonSzolg.GetParam("plezaras_erthatar")
                        If lOsszeg <= lCsomSzolgKerlezar Then
                            lKulsz = String.Format(clsResManager.GetString(18), lKSZLEZ.KulonSzolg.sNev, KulonSzolg.sNev, CStr(lCsomSzolgKerlezar))
                        End If
                    End If
                    lKSZLEZ = Nothing

                End If

                If clsPBFGlobal.gInCsoport("A_19", IgSzolg.AlapSzolg.sSzolgId) Or clsPBFGlobal.gInCsoport("A_17", IgSzolg.AlapSzolg.sSzolgId) Then
                    Dim lKSZUVT As clsKSzUVT
                    Dim lsAertek As String

                    ' ldArfoly is reused here to hold the base service's aruh_ertek_kot value,
                    ' with 0 when it is not numeric.
                    If IgSzolg.AlapSzolg.sSzolgId <> "A_175_UZL" AndAlso IgSzolg.AlapSzolg.sSzolgId <> "A_176_NET" AndAlso IgSzolg.AlapSzolg.sSzolgId <> "A_176_NKP" Then
                        lsAertek = IgSzolg.AlapSzolg.GetParam("aruh_ertek_kot")
                        If IsNumeric(lsAertek) Then
                            ldArfoly = CDec(lsAertek)
                        Else
                            ldArfoly = 0
                        End If

                        lKSZUVT = IgSzolg.Item("K_UVT")
                        ' The minimum applies only when a K_UVT service is attached and its amount
                        ' exceeds that value. The bound is strict: with min_ertek 50000, lMinErtek
                        ' is 50001, so 50000 is rejected.
                        If Not lKSZUVT Is Nothing AndAlso ldArfoly < CType(lKSZUVT, clsKSzUVT).Osszeg Then
                            lMinErtek = CDec(KulonSzolg.GetParam("min_ertek")) + 1
                            If lOsszeg < lMinErtek Then
                                lKulsz = String.Format(clsResManager.GetString(19), LCase$(KulonSzolg.sNev), CStr(lMinErtek))
                            End If
                        End If
                        lKSZUVT = Nothing
                    End If

                End If

                If lKulsz <> "" Then
                    SetOsszeg = lKulsz
                    Exit Function
                End If
                ' The original input is stored, not the DTS-converted value.
                mdOsszeg = vdOsszeg
                SetOsszeg = lKulsz
            Else
                ' The rejection message is chosen by which limits are non-zero. Example: min 0 and
                ' max 500 gives message 21; both zero gives message 23.
                lMinErtek = IgSzolg.IgenybevettSzolg.Feltetel.MinErtek(KulonSzolg.sKSzolgId)
                lMaxErtek = IgSzolg.IgenybevettSzolg.Feltetel.MaxErtek(KulonSzolg.sKSzolgId)

                If Me.sEgyseg = "DTS" Then
                    ' Both values are shown in Ft and DTS, with Ft computed as limit times the
                    ' DTS_arfoly rate read above.
                    Dim lstrMinErtek As String = String.Format("{0} Ft ({1} DTS)", lMinErtek * ldArfoly, lMinErtek)
                    Dim lstrMaxErtek As String = String.Format("{0} Ft ({1} DTS)", lMaxErtek * ldArfoly, lMaxErtek)
                    ' A positive product means both limits are set (for example 100 and 500), so
                    ' the message names a range.
                    If lMinErtek * lMaxErtek > 0 Then
                        Return String.Format(clsResManager.GetString(20), LCase$(KulonSzolg.sNev), lstrMinErtek, lstrMaxErtek, "")
                    ElseIf lMinErtek = 0 And lMaxErtek > 0 Then
                        Return String.Format(clsResManager.GetString(21), LCase$(KulonSzolg.sNev), lstrMaxErtek, "")
                    ElseIf lMinErtek > 0 And lMaxErtek = 0 Then
                        Return String.Format(clsResManager.GetString(22), LCase$(KulonSzolg.sNev), lstrMinErtek, "")
                    Else
                        Return clsResManager.GetString(23)
                    End If

                Else

                    If lMinErtek * lMaxErtek > 0 Then
                        Return String.Format(clsResManager.GetString(20), LCase$(KulonSzolg.sNev), CStr(lMinErtek), CStr(lMaxErtek), "Ft")
                    ElseIf lMinErtek = 0 And lMaxErtek > 0 Then
                        Return String.Format(clsResManager.GetString(21), LCase$(KulonSzolg.sNev), CStr(lMaxErtek), "Ft")
                    ElseIf lMinErtek > 0 And lMaxErtek = 0 Then
                        Return String.Format(clsResManager.GetString(22), LCase$(KulonSzolg.sNev), CStr(lMinErtek), "Ft")
                    Else
                        Return clsResManager.GetString(23)
                    End If

                End If


            End If
            Exit Function

Err_:
            ' Re-raises the error with the class and method name put in front of the description,
            ' so the caller gets the failure.
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetOsszeg } " & Err.Description)
            SetOsszeg = lKulsz
        End Function

        Public Overrides ReadOnly Property Osszeg() As Decimal
            Get
                Osszeg = mdOsszeg
            End Get
        End Property

        Public Property Dokumentum() As Boolean
            Get
                Dokumentum = mbDokumentum
            End Get
            Set(ByVal vbDokumentum As Boolean)
                mbDokumentum = vbDokumentum
            End Set
        End Property

        Public ReadOnly Property ErtekHatar() As Decimal
            Get
                ErtekHatar = mdErtekHatar
            End Get
        End Property


        Public Property Megjegyzes() As String
            Get
                Megjegyzes = msMegjegyzes
            End Get
            Set(ByVal vsMegjegyzes As String)
                msMegjegyzes = vsMegjegyzes
            End Set
        End Property


        ''' <summary>
        ''' Starts from the base class mode and replaces it only when the stored amount is small
        ''' enough, or large enough, for the group rules.
        ''' </summary>
        Public Overrides ReadOnly Property KezelesiMod() As Short
            Get
                On Error GoTo Err_

                KezelesiMod = MyBase.KezelesiMod
                Dim sRelacio As String
                Dim bRes As Boolean

                If clsPBFGlobal.gInCsoport("A_12", KulonSzolg.sSzolgCsopKod) Then
                    sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                    ' For the A_12 group, amounts up to the relation's threshold give mode 2.
                    ' Example: b_erth_ertcsom 10000 and amount 12000 keeps the base mode.
                    ' Relations other than B or K always keep the base mode.
                    If sRelacio = "B" Then
                        If mdOsszeg > clsPOBCoder.decodeDecimal(KulonSzolg.GetParam("b_erth_ertcsom"), bRes) Then
                            Exit Property
                        End If
                        KezelesiMod = 2
                    ElseIf sRelacio = "K" Then
                        If mdOsszeg > clsPOBCoder.decodeDecimal(KulonSzolg.GetParam("k_erth_ertcsom"), bRes) Then
                            Exit Property
                        End If
                        KezelesiMod = 2
                    End If
                ElseIf clsPBFGlobal.gInCsoport("A_19", KulonSzolg.sSzolgCsopKod) _
                    Or clsPBFGlobal.gInCsoport("A_17", KulonSzolg.sSzolgCsopKod) _
                    Or clsPBFGlobal.gInCsoport("A_811", KulonSzolg.sSzolgCsopKod) Then
                    ' For these groups the direction is reversed: only amounts above erth_teteles
                    ' give mode 3.
                    If mdOsszeg <= clsPOBCoder.decodeDecimal(KulonSzolg.GetParam("erth_teteles"), bRes) Then
                        Exit Property
                    End If
                    KezelesiMod = 3
                End If
                Exit Property
Err_:
                Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".KezelesiMod } " & Err.Description)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Both routines get the class itself and mdErtekHatar. Dij is the sum of both locals, but
        ''' each branch hands only one local to a fee routine, so the other stays 0.
        ''' </summary>
        Public Overrides Function DijSzamitas() As Boolean
            On Error GoTo Err_
            Dim lDij As Decimal = 0
            Dim ldKedvDij As Decimal = 0
            ' This base service uses the amount-band fee with the stored amount. All others use
            ' the stepped fee, driven by mdOsszeg and the Dokumentum flag.
            If IgSzolg.AlapSzolg.sSzolgId = "A_125_HAR" Then
                Dim udtDijTetelTmp As New sclsKulonszolgDij
                With udtDijTetelTmp
                    .sSzolg = KulonSzolg.sKSzolgId
                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod

                    .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                    .sOsszeghatarok = mdOsszeg
                End With
                clsPBFGlobal.KulonszolgDij(Me, udtDijTetelTmp, lDij, mdErtekHatar, 0, 0)
            Else
                Dim udtDijTetelTmp As New sclsLepcsosDij
                With udtDijTetelTmp
                    .sSzolg = KulonSzolg.sKSzolgId
                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod

                    .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                    .sKedv = IIf(mbDokumentum, "1", "0")
                End With
                clsPBFGlobal.LepcsosDij(Me, udtDijTetelTmp, mdOsszeg, ldKedvDij, False, mdErtekHatar)
            End If

            Dij = lDij + ldKedvDij

            DijSzamitas = True

            Exit Function
Err_:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijSzamitas } " & Err.Description)
        End Function

        Public Function SetEgyseg(ByVal vsEgyseg As String) As String
            On Error GoTo Err_

            ' Feltetel must accept the unit first; only then is sEgyseg changed, and a rejected
            ' unit leaves the old one in place.
            If IgSzolg.IgenybevettSzolg.Feltetel.SetEgyseg(vsEgyseg, KulonSzolg.sKSzolgId) Then
                sEgyseg = vsEgyseg
                SetEgyseg = ""
            Else
                SetEgyseg = clsResManager.GetString(24)
            End If

            Exit Function

Err_:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetEgyseg } " & Err.Description)
        End Function

        ''' <summary>
        ''' For the A_19 group, preselects the largest amount Feltetel allows. The message returned
        ''' by SetOsszeg is dropped, so the result is empty unless an error is raised.
        ''' </summary>
        Public Overrides Function Igenybevesz() As String

            Dim lKulsz As String
            lKulsz = ""
            On Error GoTo Err_
            If clsPBFGlobal.gInCsoport("A_19", IgSzolg.AlapSzolg.sSzolgId) Then
                Dim ldOsszeg As Decimal

                ldOsszeg = IgSzolg.Feltetel.MaxErtek(KulonSzolg.sKSzolgId)
                SetOsszeg(ldOsszeg)
            End If
            Igenybevesz = lKulsz
            Exit Function

Err_:
            Err.Raise(Err.Number, , TypeName(Me) & ".Igenybevesz } " & Err.Description)
            Igenybevesz = lKulsz
        End Function
    End Class

End Namespace
