' Parses scanned barcode text into a clsLeolvasottTeteles item, or into a clsLeolvasottHiba error
' carrying the raw text and a message. ErtVonalkod is the entry point: it checks the two-character
' prefix and dispatches on prefix group and length to the ErtDalvorix13, ErtDalvorix20 and
' ErtDalvorix26 layout parsers. It then looks up the item type and service data through clsImpErt.
' The layout parsers fill the shared item field by field and report failure only through their
' ByRef hiba argument, which the caller initialises to Nothing and tests afterwards. The
' character-class helpers and the MOD10 and MOD11 check digit functions carry all field
' validation.
Namespace ImpErt
Friend Module modImpErt

    ' Szoveg ellenorzese
    Private Function CDV_CsakSzam(ByVal s As String) As Boolean
        Dim lCount As Long
        Dim lAsc As Integer

        ' An empty string passes, since the loop never runs; the check digit functions then reject
        ' it by its length.
        For lCount = 1 To Len(s)
            lAsc = Asc(Mid(s, lCount, 1))
            If lAsc < 48 Or lAsc > 57 Then
                CDV_CsakSzam = False
                Exit Function
            End If
        Next
        CDV_CsakSzam = True
    End Function

    ' MOD10 ellenorzo osszeg
    Public Function CDV_MOD10(ByVal s As String) As String
        Dim Checksum As Integer

        If CDV_CsakSzam(s) = False Then
            CDV_MOD10 = ""
            Exit Function
        End If

        If Len(s) <> 7 And Len(s) <> 9 Then
            CDV_MOD10 = ""
            Exit Function
        End If

        Checksum = CInt(Mid(s, 1, 1)) * 3
        Checksum = CInt(Mid(s, 2, 1)) + Checksum
        Checksum = CInt(Mid(s, 3, 1)) * 3 + Checksum
        Checksum = CInt(Mid(s, 4, 1)) + Checksum
        Checksum = CInt(Mid(s, 5, 1)) * 3 + Checksum
        Checksum = CInt(Mid(s, 6, 1)) + Checksum
        Checksum = CInt(Mid(s, 7, 1)) * 3 + Checksum
        If Len(s) > 7 Then Checksum = CInt(Mid(s, 8, 1)) + Checksum
        If Len(s) > 7 Then Checksum = CInt(Mid(s, 9, 1)) * 3 + Checksum
        Checksum = Checksum Mod 10
        CDV_MOD10 = CStr(Checksum)
    End Function

    ' MOD11 ellenorzo osszeg
    Public Function CDV_MOD11(ByVal s As String) As String
        Dim Checksum As Integer

        If CDV_CsakSzam(s) = False Then
            CDV_MOD11 = ""
            Exit Function
        End If

        If Len(s) <> 8 Then
            CDV_MOD11 = ""
            Exit Function
        End If
        Checksum = CInt(Mid(s, 1, 1)) * 8
        Checksum = CInt(Mid(s, 2, 1)) * 6 + Checksum
        Checksum = CInt(Mid(s, 3, 1)) * 4 + Checksum
        Checksum = CInt(Mid(s, 4, 1)) * 2 + Checksum
        Checksum = CInt(Mid(s, 5, 1)) * 3 + Checksum
        Checksum = CInt(Mid(s, 6, 1)) * 5 + Checksum
        Checksum = CInt(Mid(s, 7, 1)) * 9 + Checksum
        Checksum = CInt(Mid(s, 8, 1)) * 7 + Checksum
        Checksum = Checksum Mod 11
        ' Remainder 0 maps to 5, remainder 1 maps to 0, and any other r maps to 11 - r. For
        ' "12345678" the sum is 204 and 204 mod 11 = 6, so the result is "5".
        If Checksum = 0 Then
            Checksum = 5
        ElseIf Checksum = 1 Then
            Checksum = 0
        Else
            Checksum = 11 - Checksum
        End If
        CDV_MOD11 = CStr(Checksum)
    End Function

    ''' <summary>
    ''' Only ASCII digits and upper-case Latin letters pass; lower-case and accented letters fail,
    ''' and an empty string passes.
    ''' </summary>
    Public Function CsakSzamEsBetu(ByVal s As String) As Boolean
        Dim lCount As Long
        Dim lAsc As Integer

        For lCount = 1 To Len(s)
            lAsc = Asc(Mid(s, lCount, 1))
            '0-9=>48-57, A-Z=>65-90
            If (lAsc < 48 Or lAsc > 57) AndAlso
                (lAsc < 65 Or lAsc > 90) Then
                CsakSzamEsBetu = False
                Exit Function
            End If
        Next

        CsakSzamEsBetu = True

    End Function

    ''' <summary>
    ''' An empty string counts as all digits.
    ''' </summary>
    Public Function CsakSzam(ByVal s As String) As Boolean
        Dim lCount As Long
        Dim lAsc As Integer

        For lCount = 1 To Len(s)
            lAsc = Asc(Mid(s, lCount, 1))
            If lAsc < 48 Or lAsc > 57 Then
                CsakSzam = False
                Exit Function
            End If
        Next

        CsakSzam = True

    End Function

    ''' <summary>
    ''' Accepts digits and the asterisk (code 42). An empty string passes because the result starts
    ''' as True.
    ''' </summary>
    Public Function CsakSzamEsCsillag(ByVal s As String) As Boolean
        Dim i As Integer
        Dim lAsc As Short

        CsakSzamEsCsillag = True

        For i = 1 To Len(s)
            lAsc = Asc(Mid(s, i, 1))
            If (lAsc < 48 Or lAsc > 57) AndAlso (lAsc <> 42) Then
                CsakSzamEsCsillag = False
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Only A to Z pass, and an empty string passes.
    ''' </summary>
    Public Function CsakBetu(ByVal s As String) As Boolean
        Dim lCount As Long
        Dim lAsc As Integer

        For lCount = 1 To Len(s)
            lAsc = Asc(Mid(s, lCount, 1))
            'A-Z=>65-90
            If lAsc < 65 Or lAsc > 90 Then
                CsakBetu = False
                Exit Function
            End If
        Next

        CsakBetu = True

    End Function

    ''' <summary>
    ''' Every error result of this module is built here. It is marked as Hiba with an unknown
    ''' identifier source and keeps the raw scanned text.
    ''' </summary>
    Private Function LeolvasasiHiba(ByVal sImp As String, ByVal sSzoveg As String) As clsLeolvasottHiba
        LeolvasasiHiba = New clsLeolvasottHiba
        With LeolvasasiHiba
            .sHibaSzoveg = sSzoveg
            .eHibakod = clsLeolvasottObjektum.E_Hibakod.Hiba
            .sLeolvasottSzoveg = sImp
            .AzonositoForrasa = clsLeolvasottObjektum.E_AzonositoForrasa.Ismeretlen
        End With
    End Function

    ''' <summary>
    ''' Returns either the parsed item or an error object, both handled as clsLeolvasottObjektum.
    ''' Impulzus must not be Nothing, because its Length is read directly. bCDV decides whether a
    ''' check digit mismatch is an error. bKMR skips the item type lookup, which leaves sTipus
    ''' unset.
    ''' </summary>
    Public Function ErtVonalkod(ByVal bCDV As Boolean, ByRef Impulzus As String, Optional ByVal bCsomagCDV As Boolean = True, Optional ByVal bKMR As Boolean = False, Optional ByVal bCsKR As Boolean = False) As clsLeolvasottObjektum

        Dim lImpLen As Integer
        Dim sKuldemenyTipus As String
        Dim elso2 As String
        Dim nKT As Integer = 0
        Dim oTXS As ClsStr1.sclsTipusXSzolg = Nothing
        Dim oLT As New clsLeolvasottTeteles
        oLT.sLeolvasottSzoveg = Impulzus
        oLT.AzonositoForrasa = clsLeolvasottObjektum.E_AzonositoForrasa.Ismeretlen

        lImpLen = Impulzus.Length

        elso2 = Left(Impulzus, 2)

        ' Only these nine prefixes are accepted; text shorter than two characters also ends in the
        ' error.
        Select Case elso2
            Case "PN", "PB", "PK", "PG", "PL", "PH", "PI", "PA", "PM"
            Case Else
                ErtVonalkod = LeolvasasiHiba(Impulzus, "Ismeretlen típusú vonalkód / sikertelen olvasás.")
                Return ErtVonalkod
        End Select

        ' Prefixes other than PA and PM accept only 13 or 26 characters, and their 26-character
        ' form always carries a shipment identifier.
        If elso2 <> "PA" And elso2 <> "PM" Then
            Select Case lImpLen
                Case 13
                    Dim hiba13 As clsLeolvasottHiba = Nothing
                    ErtDalvorix13(Impulzus, oLT, bCDV, hiba13)
                    If hiba13 IsNot Nothing Then
                        ErtVonalkod = hiba13
                        Return ErtVonalkod
                    Else
                        nKT = 13
                    End If
                Case 26
                    Dim hiba26 As clsLeolvasottHiba = Nothing
                    ErtDalvorix26(Impulzus, oLT, bCDV, True, hiba26)
                    If hiba26 IsNot Nothing Then
                        ErtVonalkod = hiba26
                        Return ErtVonalkod
                    Else
                        nKT = 26
                    End If
                Case Else
                    ErtVonalkod = LeolvasasiHiba(Impulzus, "Ismeretlen típusú vonalkód / sikertelen olvasás.")
                    Return ErtVonalkod
            End Select
        Else
            Select Case lImpLen
                Case 13
                    ' A 13-character PA code ending in two letters has its own layout: prefix,
                    ' eight-character identifier, one check character and a two-letter country
                    ' code. Any other 13-character PA or PM code is parsed like the general
                    ' 13-character form.
                    If Impulzus.StartsWith("PA") AndAlso CsakBetu(Impulzus.Substring(11, 2)) Then
                        oLT.sTC = Impulzus.Substring(0, 2)
                        oLT.sFeladoAzonosito = ""
                        oLT.sAzonosito = Impulzus.Substring(2, 8)
                        oLT.sCDV = Impulzus.Substring(10, 1)
                        oLT.sOrszagKod = Impulzus.Substring(11, 2)
                        If Not CsakBetu(oLT.sOrszagKod) Then
                            ErtVonalkod = LeolvasasiHiba(Impulzus, "Ismeretlen típusú vonalkód / sikertelen olvasás.")
                            Return ErtVonalkod
                        End If
                        ' A check character of "X" skips verification. Otherwise a mismatch with
                        ' CDV_MOD11 of the identifier is an error only when bCDV is set. A
                        ' non-numeric identifier makes CDV_MOD11 return an empty string, which
                        ' never matches.
                        If oLT.sCDV <> "X" AndAlso CDV_MOD11(oLT.sAzonosito) <> oLT.sCDV Then
                            If bCDV Then
                                ErtVonalkod = LeolvasasiHiba(Impulzus, "CDV hibás azonosító!")
                                Return ErtVonalkod
                            End If
                        End If
                        nKT = 13
                    Else
                        Dim hibaPA13 As clsLeolvasottHiba = Nothing
                        ErtDalvorix13(Impulzus, oLT, bCDV, hibaPA13)
                        If hibaPA13 IsNot Nothing Then
                            ErtVonalkod = hibaPA13
                            Return ErtVonalkod
                        Else
                            nKT = 13
                        End If
                    End If
                Case 20
                    Dim hiba20 As clsLeolvasottHiba = Nothing
                    ErtDalvorix20(Impulzus, oLT, bCDV, hiba20)
                    If hiba20 IsNot Nothing Then
                        ErtVonalkod = hiba20
                        Return ErtVonalkod
                    Else
                        ' The 20-character form is passed to GetKuldemenyTipus as length 13, the
                        ' same value as its 13-character leading layout.
                        nKT = 13
                    End If
                Case 26
                    Dim hibaPA26 As clsLeolvasottHiba = Nothing
                    ' With False, positions 14 to 16 are only checked to be digits and are not
                    ' stored.
                    ErtDalvorix26(Impulzus, oLT, bCDV, False, hibaPA26)
                    If hibaPA26 IsNot Nothing Then
                        ErtVonalkod = hibaPA26
                        Return ErtVonalkod
                    Else
                        nKT = 26
                    End If
                Case Else
                    ErtVonalkod = LeolvasasiHiba(Impulzus, "Ismeretlen típusú vonalkód / sikertelen olvasás.")
                    Return ErtVonalkod
            End Select
            ' Every PA or PM item that parses gets shipment identifier "001", whichever layout it
            ' used.
            oLT.sSzallitmanyAzonosito = "001"
        End If

        ' An empty type rejects the whole code. sOrszagKod is filled only by the PA letter layout.
        If Not bKMR Then
            sKuldemenyTipus = clsImpErt.GetKuldemenyTipus(oLT.sTC, nKT, oLT.sOrszagKod)

            oLT.sTipus = sKuldemenyTipus
            If oLT.sTipus = "" Then
                oLT = Nothing
                ErtVonalkod = LeolvasasiHiba(Impulzus, "Ismeretlen típusú vonalkód / sikertelen olvasás.")
                Return ErtVonalkod
            End If
        End If

        ' Service data is optional: a Nothing result or any exception leaves the service fields
        ' unset, and the item is still returned.
        Try
            oTXS = clsImpErt.GetTipusXSzolg(Impulzus)
            If oTXS IsNot Nothing Then
                oLT.sAlapertKSz = oTXS.sAlapertKSz
                oLT.sErtRelacio = oTXS.sErtRelacio
                oLT.sAlapszolgaltatas = oTXS.sSzolg
                oLT.shValaszthatoKSz.ErtekStr = oTXS.sValKSz
                oLT.sSzolgViszony = oTXS.sSzolgViszony
            End If
        Catch ex As Exception

        End Try

        ErtVonalkod = oLT

    End Function

    ''' <summary>
    ''' Zero-based layout: 0-1 prefix, 2-4 sender identifier (digits or upper-case letters), 5-11
    ''' seven-digit serial, 12 MOD10 check digit of the serial, 13-15 shipment identifier, 16-19
    ''' four-digit recipient postal code, 20-25 an amount decoded by clsPOBCoder.decodeDecimal.
    ''' Fields are written to oLT as they are read, so on error oLT is partly filled, but the caller
    ''' then returns hiba instead.
    ''' </summary>
    Private Sub ErtDalvorix26(ByVal Impulzus As String, ByVal oLT As clsLeolvasottTeteles, ByVal bCDV As Boolean, ByVal bSzallitmanyAzonositoVan As Boolean, ByRef hiba As clsLeolvasottHiba)
        oLT.sTC = Impulzus.Substring(0, 2)
        oLT.sFeladoAzonosito = Impulzus.Substring(2, 3)

        If Not CsakSzamEsBetu(oLT.sFeladoAzonosito) Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (feladó azonosító)")
            Return
        End If

        oLT.sAzonosito = Impulzus.Substring(5, 7)
        oLT.sCDV = Impulzus.Substring(12, 1)

        If Not CsakSzam(oLT.sAzonosito) Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (sorszám)")
            Return
        ElseIf (CDV_MOD10(oLT.sAzonosito) <> oLT.sCDV) AndAlso bCDV Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (CDV)")
            Return
        End If

        If bSzallitmanyAzonositoVan Then
            oLT.sSzallitmanyAzonosito = Impulzus.Substring(13, 3)
            ' For PG, PL and PH the shipment identifier must be exactly "001"; other prefixes
            ' accept any three digits.
            If oLT.sTC.Equals("PG") OrElse oLT.sTC.Equals("PL") OrElse oLT.sTC.Equals("PH") Then
                If Not String.Equals(oLT.sSzallitmanyAzonosito, "001") Then
                    hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (szállítmány azon.)")
                    Return
                End If
            ElseIf Not CsakSzam(oLT.sSzallitmanyAzonosito) Then
                hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (szállítmány azon.)")
                Return
            End If
        ElseIf Not CsakSzam(Impulzus.Substring(13, 3)) Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (14. - 16. karakter nem szám)")
            Return
        End If

        oLT.sCimzettIrszam = Impulzus.Substring(16, 4)
        If Not CsakSzam(oLT.sCimzettIrszam) Then 'Címzett irányítószáma max. 4 karakter!
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (címzett irsz.)") '17. - 20. karakter
            Return
        End If

        Dim bRes As Boolean
        ' bRes reports whether the six characters decoded, and a failed decode is an error
        ' regardless of bCDV.
        oLT.dUVOsszeg = ClsStr1.POB.clsPOBCoder.decodeDecimal(Impulzus.Substring(20, 6), bRes)
        If Not bRes Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (UV összeg)") '21. - 26. karakter
            Return
        End If

    End Sub

    ''' <summary>
    ''' Uses the first 13 positions of the 26-character layout, without the shipment, postal code
    ''' and amount fields.
    ''' </summary>
    Private Sub ErtDalvorix13(ByVal Impulzus As String, ByVal oLT As clsLeolvasottTeteles, ByVal bCDV As Boolean, ByRef hiba As clsLeolvasottHiba)
        oLT.sTC = Impulzus.Substring(0, 2)
        oLT.sFeladoAzonosito = Impulzus.Substring(2, 3)

        If Not CsakSzamEsBetu(oLT.sFeladoAzonosito) Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (feladó azonosító)")
            Return
        End If

        oLT.sAzonosito = Impulzus.Substring(5, 7)
        oLT.sCDV = Impulzus.Substring(12, 1)

        If Not CsakSzam(oLT.sAzonosito) Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (sorszám)")
            Return
        ElseIf (CDV_MOD10(oLT.sAzonosito) <> oLT.sCDV) AndAlso bCDV Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (CDV)")
            Return
        End If

    End Sub

    ''' <summary>
    ''' Same first 13 characters as ErtDalvorix13, followed by 7 digits that are checked but not stored.
    ''' </summary>
    Private Sub ErtDalvorix20(ByVal Impulzus As String, ByVal oLT As clsLeolvasottTeteles, ByVal bCDV As Boolean, ByRef hiba As clsLeolvasottHiba)
        oLT.sTC = Impulzus.Substring(0, 2)
        oLT.sFeladoAzonosito = Impulzus.Substring(2, 3)

        If Not CsakSzamEsBetu(oLT.sFeladoAzonosito) Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (feladó azonosító)")
            Return
        End If

        oLT.sAzonosito = Impulzus.Substring(5, 7)
        oLT.sCDV = Impulzus.Substring(12, 1)

        If Not CsakSzam(oLT.sAzonosito) Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (sorszám)")
            Return
        ElseIf (CDV_MOD10(oLT.sAzonosito) <> oLT.sCDV) AndAlso bCDV Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (CDV)")
            Return
        End If

        ' This is the last step, so setting hiba here ends the parse without a Return.
        If Not CsakSzam(Impulzus.Substring(13, 7)) Then
            hiba = LeolvasasiHiba(Impulzus, "Hibás azonosító! (nem szám a 13. karakter után)")
        End If

    End Sub

End Module
End Namespace
