' Computes the fee of one extra service (KulonSzolg) attached to a requested service (IgSzolg) by
' overriding DijSzamitas. DijSzamitas switches on the extra service code and does one of three
' things: sets Dij to zero, fills a tariff key and calls KulonszolgDij, or hands off to a private
' Dij* helper. Each helper builds an sclsKulonszolgDij key, or for some A_175/A_176 group cases an
' sclsSzorzosDij key whose type comes from K_IDO_Igenybeveve, and copies the looked-up amount into
' Dij. The return-receipt pricing lives in GetDijTER, so DijTER (writing Dij) and FizDijTER
' (writing FizDij) share it. Every method uses On Error GoTo and re-raises with the type and
' method name prefixed to the message.
Imports System.Reflection
Imports ClsStr1

Namespace DralaTo
Public Class clsKSzGeneral

    Inherits clsIgKulonSzolg

    Const csKSzGen As String = "KSzGen"
    Const csParent As String = "Parent"

    Public dTERTORAlapdij As Decimal

    ''' <summary>
    ''' Dispatches on KulonSzolg.sKSzolgId and leaves the fee in Dij. The result is True unless a
    ''' helper returns otherwise. An unlisted code throws, and that exception is caught by err_ and
    ''' re-raised with this method's name in front of the message.
    ''' </summary>
    Public Overrides Function DijSzamitas() As Boolean

        Dim sKSz As sclsKulonszolgDij
        Dim rdDij As Decimal


        On Error GoTo err_

        ' Set first so that each branch that only assigns Dij and drops out of the Select still
        ' returns True.
        DijSzamitas = True

        Select Case KulonSzolg.sKSzolgId
            Case "K_KNY" 'Kötvény
                ' Leaves with Dij zero and a True result, without any tariff lookup.
                Dij = 0
                Exit Function
            Case "K_EXT" 'Extra kezelés

                Return DijExtraKezeles()
            Case "K_EKE" 'Egyedi kezelés

                Return DijEgyediKezeles()

            Case "K_LNK", "K_2XK" 'levélcsomagok gyűjtőszámlás

                sKSz = New sclsKulonszolgDij
                With sKSz
                    .sSzolg = KulonSzolg.sKSzolgId
                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    ' Only the relation factor is keyed here; no route (sVszlt) or weight is set.
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

                End With
                ' The looked-up amount is read back from rdDij and then copied into Dij. Every
                ' call in this class passes the same three trailing zeros.
                Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)

                Dij = rdDij

            ' These codes carry no fee of their own.
            Case "K_INV", "K_KRF", "K_PSZ", "K_ELL", "K_ALA"

                Dij = 0

            Case "K_ADM", "K_NKE", "K_BON", "K_EXR", "K_GAR", "K_FAV", "K_KOM" 'Adminisztrációs kszg/Nyomtatvány/Bontás/Expressz/Garantált/Fizetett válasz/Formátum felár

                sKSz = New sclsKulonszolgDij
                With sKSz
                    .sSzolg = KulonSzolg.sKSzolgId

                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

                End With

                Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)

                Dij = rdDij

            Case "K_ORZ" 'Orzet

                ' Zero is preset so that each path below that creates no key leaves a zero fee.
                Dij = 0

                ' For group codes A_176_NET and A_176_NKP no key is created, so the Nothing check
                ' below exits with Dij zero. Plain A_176 is not excluded and reaches the Else
                ' branch, which always prices.
                If Not (KulonSzolg.sSzolgCsopKod = "A_176_NET" Or KulonSzolg.sSzolgCsopKod = "A_176_NKP") Then
                    If gInCsoport("A_175", KulonSzolg.sSzolgCsopKod) Then
                        Dim sztmp As Short = 0
                        ' Within the A_175 group, only text that parses as a Short equal to 10
                        ' creates a key. For example, sErtek "10" is priced, while "5" or "abc"
                        ' leaves sKSz Nothing and the fee zero. Short.TryParse also rejects
                        ' numeric text outside the Short range, such as "40000".
                        If IsNumeric(sErtek) Then
                            If Short.TryParse(sErtek, sztmp) Then
                                Select Case sztmp
                                    Case 10
                                        sKSz = New sclsKulonszolgDij
                                    Case Else
                                End Select
                            End If
                        End If
                    Else
                        sKSz = New sclsKulonszolgDij
                    End If
                End If

                ' sKSz is Nothing here exactly when none of the branches above created a key.
                If sKSz Is Nothing Then
                    Exit Function
                End If
                With sKSz
                    .sSzolg = KulonSzolg.sKSzolgId

                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    ' Unlike the K_LNK and K_ADM groups, this key carries the route as well as the
                    ' relation.
                    .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                End With
                Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)
                Dij = rdDij

            Case "K_IDO" 'Idore szolgaltatas 

                ' When the requested service also holds a K_IDA entry, K_IDO costs nothing and no
                ' lookup is made.
                If IgSzolg("K_IDA") IsNot Nothing Then
                    Dij = 0
                    Exit Function
                End If

                sKSz = New sclsKulonszolgDij
                With sKSz
                    .sSzolg = KulonSzolg.sKSzolgId

                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                End With
                Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)
                Dij = rdDij

            Case "K_AJN", "K_KAJ", "K_BAJ", "K_SKZ", "K_EXP", "K_MEH", "K_ROM", "K_TET", "K_VNY", "K_VEA", "K_MSZ",
                 "K_ARU", "K_DU", "K_ZSK", "K_AAT", "K_AAA", "K_DOK", "K_RLC", "K_ESZ"  'Ajánlott, értéknyilatkozat, díjbekérési utalvány

                ' Relation plus route, with no weight band, for this whole list of codes.
                sKSz = New sclsKulonszolgDij
                With sKSz
                    .sSzolg = KulonSzolg.sKSzolgId

                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                End With
                Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)
                Dij = rdDij

            Case "K_LEZ"
                Return DijLEZ()

            Case "K_BER"
                Return DijBER()

            Case "K_TOR"
                Return DijTOR()

            Case "K_TER"  'Tértivevény
                Return DijTER()

            Case "K_TEV"
                Return DijTEV()

            Case "K_ETV"
                Return DijETV()

            Case "K_REG"
                Return DijRegisztralt()

            Case "K_LEH"   'Lehívásos szolgáltatás
                Return DijLehivasos()

            Case Else
                Throw New Exception(clsResManager.GetString(25)) 'Dij hozzárendelést nem tartalmaz!
        End Select

        ' Stops normal completion from falling into the err_ handler.
        Exit Function

err_:
        ' Keeps the original error number and source and prefixes the runtime type name and
        ' method. A failure inside a helper therefore surfaces as "Type.DijSzamitas } Type.DijLEZ
        ' } message".
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijSzamitas } " & Err.Description)

    End Function

    ''' <summary>
    ''' Keyed on service, group and relation only, with no route or weight.
    ''' </summary>
    Private Function DijBER() As Boolean
        Dim sKSz As sclsKulonszolgDij
        Dim rdDij As Decimal

        On Error GoTo err_

        DijBER = True

        sKSz = New sclsKulonszolgDij
        With sKSz
            .sSzolg = KulonSzolg.sKSzolgId

            .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
            .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

        End With

        Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)

        Dij = rdDij

        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijBER } " & Err.Description)

    End Function 'Function DijBER() As Boolean

    ''' <summary>
    ''' Adds the weight factor to the key, so the K_EXT fee depends on the weight band as well as
    ''' the relation.
    ''' </summary>
    Private Function DijExtraKezeles() As Boolean

        Dim sKSz As sclsKulonszolgDij
        Dim rdDij As Decimal


        On Error GoTo err_

        DijExtraKezeles = True

        sKSz = New sclsKulonszolgDij
        With sKSz
            .sSzolg = KulonSzolg.sKSzolgId

            .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
            .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

            .sSulyhatarok = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSuly)

        End With

        Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)

        Dij = rdDij

        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijExtraKezeles } " & Err.Description)

    End Function


    ''' <summary>
    ''' Requires IgSzolg to be a clsUzletiCsomag; otherwise the CType fails and err_ re-raises. Any
    ''' sKezbesitesHelye other than "RA" selects the multiplier tariff, while "RA" selects the
    ''' route-keyed KulonszolgDij fee.
    ''' </summary>
    Private Function DijEgyediKezeles() As Boolean

        Dim sKSz As sclsKulonszolgDij
        Dim esszInv As sclsSzorzosDij
        Dim lerokezhelyre As Boolean = False


        On Error GoTo err_

        If CType(IgSzolg, clsUzletiCsomag).sKezbesitesHelye <> "RA" Then
            lerokezhelyre = True
        End If

        If lerokezhelyre Then
            esszInv = New sclsSzorzosDij
            With esszInv
                .sSzolg = KulonSzolg.sKSzolgId

                .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

                ' "2" when no K_IDO is requested and "1" when it is.
                .sTipus = K_IDO_Igenybeveve()

            End With

            ' Writes straight into Dij rather than through a local copy.
            Call SzorzosDij(Me, esszInv, Dij)

            esszInv = Nothing

        Else 'ha reklámárut küldetik kikézbesítésre, akkor fix ár
            ' Keyed on route and relation, with no weight band.
            sKSz = New sclsKulonszolgDij

            With sKSz
                .sSzolg = KulonSzolg.sKSzolgId

                .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod

                .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

            End With

            Call KulonszolgDij(Me, sKSz, Dij, 0, 0, 0)

        End If

        ' Returns before the err_ label, so the handler runs only on an error.
        Return True

err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijTEV } " & Err.Description)

    End Function

    ''' <summary>
    ''' Builds a route and relation key. For services in the A_19 group it also adds an amount band
    ''' taken from the K_ENY extra service.
    ''' </summary>
    Private Function DijLEZ() As Boolean
        Dim sKSz As sclsKulonszolgDij
        Dim rdDij As Decimal

        On Error GoTo err_

        DijLEZ = True

        sKSz = New sclsKulonszolgDij

        With sKSz
            .sSzolg = KulonSzolg.sKSzolgId

            .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
            .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
            .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
        End With

        If gInCsoport("A_19", KulonSzolg.sSzolgCsopKod) Then

            ' Item returns the K_ENY entry as a clsKSzENY, or Nothing when it was not requested.
            Dim sEny As clsKSzENY = IgSzolg.Item("K_ENY")

            If sEny Is Nothing Then
                ' Without K_ENY the key still carries an amount value, "0".
                sKSz.sOsszeghatarok = "0"
            Else
                ' The declared amount is turned into text with surrounding spaces trimmed; for
                ' example, Osszeg 5000 gives "5000".
                sKSz.sOsszeghatarok = Trim(CStr(sEny.Osszeg))

            End If

            sEny = Nothing
        End If

        Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)

        Dij = rdDij

        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijLEZ } " & Err.Description)

    End Function 'Function DijLEZ() As Boolean


    ''' <summary>
    ''' Picks one of three pricing paths by group code and always ends with the amount in rdDij,
    ''' copied into Dij.
    ''' </summary>
    Private Function DijTOR() As Boolean 'viszonylatos díj
        Dim sKSz As sclsKulonszolgDij
        Dim esszInv As sclsSzorzosDij
        Dim rdDij As Decimal

        On Error GoTo err_

        DijTOR = True

        ' In the A_175 group the delivery place decides: anything but "RA" uses the multiplier
        ' tariff without weight, and "RA" uses route, relation and weight.
        If gInCsoport("A_175", KulonSzolg.sSzolgCsopKod) Then
            If CType(IgSzolg, clsUzletiCsomag).sKezbesitesHelye <> "RA" Then
                esszInv = New sclsSzorzosDij
                With esszInv
                    .sSzolg = KulonSzolg.sKSzolgId

                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

                    .sTipus = K_IDO_Igenybeveve()

                End With
                Call SzorzosDij(Me, esszInv, rdDij)
            Else
                sKSz = New sclsKulonszolgDij

                With sKSz
                    .sSzolg = KulonSzolg.sKSzolgId

                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                    .sSulyhatarok = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSuly)

                End With

                Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)
            End If

        ElseIf KulonSzolg.sSzolgCsopKod = "A_176" Or KulonSzolg.sSzolgCsopKod = "A_176_NET" Or KulonSzolg.sSzolgCsopKod = "A_176_NKP" Then
            ' Exact matches on A_176, A_176_NET and A_176_NKP always use the multiplier tariff,
            ' with no delivery-place check and so no cast of IgSzolg.
            esszInv = New sclsSzorzosDij
            With esszInv
                .sSzolg = KulonSzolg.sKSzolgId
                .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                .sTipus = K_IDO_Igenybeveve()
            End With

            Call SzorzosDij(Me, esszInv, rdDij)
            esszInv = Nothing

        Else
            ' Every other group gets a fixed tariff keyed on relation, route and weight.
            sKSz = New sclsKulonszolgDij
            With sKSz
                .sSzolg = KulonSzolg.sKSzolgId
                .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                .sSulyhatarok = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSuly)

            End With

            Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)
        End If

        Dij = rdDij

        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijTOR } " & Err.Description)

    End Function

    ''' <summary>
    ''' Builds the same key as DijETV plus sBizTipus "N"; it is the only builder in this class that
    ''' sets sBizTipus.
    ''' </summary>
    Private Function DijTEV() As Boolean
        Dim sKSz As sclsKulonszolgDij
        Dim rdDij As Decimal

        On Error GoTo err_

        DijTEV = True

        sKSz = New sclsKulonszolgDij
        With sKSz
            .sSzolg = KulonSzolg.sKSzolgId

            .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
            .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
            .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
            .sSulyhatarok = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSuly)
            .sBizTipus = "N"
        End With

        Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)

        Dij = rdDij

        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijTEV } " & Err.Description)

    End Function


    ''' <summary>
    ''' Keyed on relation, route and weight band.
    ''' </summary>
    Private Function DijETV() As Boolean
        Dim sKSz As sclsKulonszolgDij
        Dim rdDij As Decimal

        On Error GoTo err_

        DijETV = True

        sKSz = New sclsKulonszolgDij
        With sKSz
            .sSzolg = KulonSzolg.sKSzolgId

            .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
            .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
            .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
            .sSulyhatarok = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSuly)
        End With

        Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)

        Dij = rdDij

        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijETV } " & Err.Description)

    End Function

    ''' <summary>
    ''' Converts the weight factor with CInt, so a non-numeric factor raises a conversion error that
    ''' err_ reports under DijTER. For example, "750" becomes 750 before GetDijTER prices it.
    ''' </summary>
    Private Function DijTER() As Boolean
        Dim rdDij As Decimal

        On Error GoTo err_

        DijTER = GetDijTER(CInt(IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSuly)), rdDij)
        Dij = rdDij

        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijTER } " & Err.Description)


    End Function

    ''' <summary>
    ''' Shared by DijTER and FizDijTER. It returns the amount only through rdDij and never sets Dij
    ''' or FizDij itself. viSuly is used only outside the A_175 group; the A_175 fixed branch reads
    ''' the weight from IgSzolg, and the multiplier branch uses no weight at all.
    ''' </summary>
    Friend Function GetDijTER(ByVal viSuly As Integer, ByRef rdDij As Decimal) As Boolean
        Dim sKSz As sclsKulonszolgDij
        Dim esszInv As sclsSzorzosDij

        On Error GoTo err_

        GetDijTER = True

        ' Same A_175 split as in DijTOR, so a change to one delivery-place rule usually needs the
        ' other as well.
        If gInCsoport("A_175", KulonSzolg.sSzolgCsopKod) Then
            If CType(IgSzolg, clsUzletiCsomag).sKezbesitesHelye <> "RA" Then
                esszInv = New sclsSzorzosDij
                With esszInv
                    .sSzolg = KulonSzolg.sKSzolgId

                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

                    .sTipus = K_IDO_Igenybeveve()

                End With
                Call SzorzosDij(Me, esszInv, rdDij)

            Else
                sKSz = New sclsKulonszolgDij

                With sKSz
                    .sSzolg = KulonSzolg.sKSzolgId

                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                    .sSulyhatarok = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSuly)

                End With

                Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)
            End If
        Else
            sKSz = New sclsKulonszolgDij
            With sKSz
                .sSzolg = KulonSzolg.sKSzolgId

                .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                ' The caller's weight goes into the key as text. For example, viSuly 750 becomes
                ' sSulyhatarok "750", which lets FizDijTER price a weight other than the one
                ' stored on IgSzolg.
                .sSulyhatarok = CStr(viSuly)

            End With
            Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)
        End If

        ' Keeps a successful run out of the err_ handler.
        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".GetDijTER } " & Err.Description)


    End Function

    ''' <summary>
    ''' Prices like DijTER but with a caller-supplied weight, stores the amount in FizDij and leaves
    ''' Dij unchanged.
    ''' </summary>
    Friend Function FizDijTER(ByVal lSuly As Integer) As Boolean
        Dim rdDij As Decimal

        On Error GoTo err_

        FizDijTER = GetDijTER(lSuly, rdDij)
        FizDij = rdDij

        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".FizDijTER } " & Err.Description)


    End Function

    ''' <summary>
    ''' Turns whether K_IDO is among the requested extra services into the sTipus string.
    ''' DijEgyediKezeles, DijTOR and GetDijTER use that string in multiplier tariff keys.
    ''' </summary>
    Private Function K_IDO_Igenybeveve() As String
        If IgSzolg.Item("K_IDO") Is Nothing Then
            K_IDO_Igenybeveve = "2"
        Else
            K_IDO_Igenybeveve = "1"
        End If
    End Function 'K_IDO_Igenybeveve() As String

    Public ReadOnly Property OrzIdo() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Keyed on relation and weight band, with no route.
    ''' </summary>
    Private Function DijLehivasos() As Boolean
        Dim sKSz As sclsKulonszolgDij
        Dim rdDij As Decimal

        On Error GoTo err_

        DijLehivasos = True

        sKSz = New sclsKulonszolgDij
        With sKSz
            .sSzolg = KulonSzolg.sKSzolgId

            .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
            .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
            .sSulyhatarok = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSuly)

        End With

        Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)

        Dij = rdDij

        Exit Function
err_:
        ' The method name comes from reflection here rather than a literal, so the prefix follows
        ' the actual method.
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & "." & MethodBase.GetCurrentMethod.Name & " } " & Err.Description)


    End Function

    ''' <summary>
    ''' Builds the same relation-and-weight key as DijLehivasos; only the service code passed in
    ''' differs.
    ''' </summary>
    Private Function DijRegisztralt() As Boolean

        Dim sKSz As sclsKulonszolgDij
        Dim rdDij As Decimal

        On Error GoTo err_

        DijRegisztralt = True

        sKSz = New sclsKulonszolgDij
        With sKSz
            .sSzolg = KulonSzolg.sKSzolgId

            .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
            .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
            .sSulyhatarok = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSuly)

        End With

        Call KulonszolgDij(Me, sKSz, rdDij, 0, 0, 0)

        Dij = rdDij

        Exit Function
err_:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & "." & MethodBase.GetCurrentMethod.Name & " } " & Err.Description)
    End Function 'Function DijRegisztralt() As Boolean

End Class
End Namespace
