' Evaluates identifiers read from items. It finds the matching type-and-service record in
' POB.clsPOBGlobal.gsocolTipusXSzolg using a leading type code, the identifier length and an
' optional trailing two-character code. From that record it reads the shipment type, the mandatory
' supplementary service or the handling mode. KiertekelAzon strips spaces and passes the text to
' ErtVonalkod together with the instance's check-digit flags; mbCsomagCDV is loaded from a service
' parameter when the instance is built. Bank account numbers are checked separately, by format and
' by a weighted check digit on each block, and clsImpErtGlobal hands out one shared, lazily
' created instance.
Option Explicit On

Imports ClsStr1
Imports ZallaZa.DralaTo

Namespace ImpErt

    Public Class clsImpErt

        ''' <summary>
        ''' Check-digit flag that is passed to ErtVonalkod as its first argument. SetCDV changes it.
        ''' </summary>
        Public mbCDV As Boolean = True
        ''' <summary>
        ''' The constructor sets this from the CDV_Ell service parameter.
        ''' </summary>
        Public mbCsomagCDV As Boolean = True

        ''' <summary>
        ''' Azon is passed to the three-argument GetTipusXSzolg as the type code itself, with no
        ''' prefix extraction, and a Hossz of 0 matches any length. Returns the record's
        ''' sEgysRakTip, or an empty string when no record matches.
        ''' </summary>
        Public Shared Function GetKuldemenyTipus(ByVal Azon As String, Optional Hossz As Integer = 0, Optional ByVal OrszKod As String = "") As String

            'Visszaadja az azonosló jellel azonosítható küldemény-típus azonosítóját.

            Dim oTipus As sclsTipusXSzolg
            Dim sRet As String = ""

            oTipus = clsImpErt.GetTipusXSzolg(Azon, Hossz, OrszKod)

            If oTipus Is Nothing Then
                sRet = ""
            Else
                sRet = oTipus.sEgysRakTip
            End If

            Return sRet

        End Function
        Public Sub SetCDV(ByVal bCDV As Boolean)
            mbCDV = bCDV
        End Sub

        ''' <summary>
        ''' Ellenőrzi és adott esetben átalkítja a paraméterként megadott bemeneti csomagszámot
        ''' </summary>
        ''' <param name="sAzon"></param>
        ''' <param name="bKMR"></param>
        ''' <param name="bCsKR"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function KiertekelAzon(ByVal sAzon As String, Optional bKMR As Boolean = False, Optional bCsKR As Boolean = False) As clsLeolvasottObjektum

            Dim sRet As String = ""

            sRet = sAzon.Replace(" ", "")

            ' The length test uses the input before spaces are removed. Shorter input returns a
            ' clsLeolvasottHiba carrying the message instead of calling ErtVonalkod.
            If sAzon.Length < 2 Then
                Dim sHiba As New clsLeolvasottHiba
                sHiba.sHibaSzoveg = "Hibás azonosító!"
                Return sHiba
            End If

            Return ErtVonalkod(mbCDV, sRet, mbCsomagCDV, bKMR, bCsKR)

        End Function

        Public Shared Function GetTipusXSzolg(ByVal sAzonosito As String) As sclsTipusXSzolg

            Dim sKuldTipus As String = String.Empty
            Dim sOrszKod As String = String.Empty

            sAzonosito = sAzonosito.Trim

            ' The type code is the longest of the first three, two or one characters that CsakBetu
            ' accepts. If none is accepted, the first two characters are used anyway.
            If modImpErt.CsakBetu(Left(sAzonosito, 3)) Then
                sKuldTipus = Left(sAzonosito, 3)
            ElseIf modImpErt.CsakBetu(Left(sAzonosito, 2)) Then
                sKuldTipus = Left(sAzonosito, 2)
            ElseIf modImpErt.CsakBetu(Left(sAzonosito, 1)) Then
                sKuldTipus = Left(sAzonosito, 1)
            Else
                sKuldTipus = Left(sAzonosito, 2)
            End If

            ' The last two characters count as the country code only when CsakBetu accepts them.
            ' Otherwise the empty code matches records that have no country code.
            If modImpErt.CsakBetu(Right(sAzonosito, 2)) Then
                sOrszKod = Right(sAzonosito, 2)
            End If

            ' The length passed on is measured after trimming.
            Return GetTipusXSzolg(sKuldTipus, sAzonosito.Length, sOrszKod)

        End Function

        ''' <summary>
        ''' Scans every record whose type code matches and whose length equals iHossz; when iHossz
        ''' is 0, any length is accepted. A record with the same country code is returned at once,
        ''' while a record with an empty country code is remembered as a fallback, the last such
        ''' record winning. For example, with records (XY, 13, "") and (XY, 13, "AB"), looking up
        ''' XY, 13, "AB" returns the second and XY, 13, "CD" returns the first. Any exception during
        ''' the scan gives Nothing.
        ''' </summary>
        Public Shared Function GetTipusXSzolg(ByVal sKuldTipus As String, ByVal iHossz As Long, ByVal sOrszKod As String) As sclsTipusXSzolg

            Dim sc_alap As sclsTipusXSzolg = Nothing

            Try
                For Each sc As sclsTipusXSzolg In POB.clsPOBGlobal.gsocolTipusXSzolg.Values
                    If sc.sKuldTipus = sKuldTipus And (sc.iHossz = iHossz Or iHossz = 0) Then
                        If sc.sOrszKod = sOrszKod Then
                            Return sc
                        ElseIf sc.sOrszKod = "" Then
                            sc_alap = sc
                        End If
                    End If
                Next
            Catch ex As Exception
                Try
                    sc_alap = Nothing
                Catch ex1 As Exception
                End Try
            End Try

            Return sc_alap

        End Function


        Public Shared Function GetKotKSz(ByVal sAzonosito As String) As String


            ' ----------------------------
            ' A csomagazonosító alapján lekéredzi a hozzátartozó kötelező kiegészítő szolgáltatást
            ' Ez a függvény a TXS táblából egy az egyben kiveszibé a kötelező kiegészítő szolgáltatást,
            '  ezért abdö kell nézni, hogy van-e olyan eset, hogy ez plusz feltétel alapján változik...
            ' ----------------------------

            On Error GoTo Vege


            ' Spaces are removed, and the lookup then runs on the whole identifier.
            sAzonosito = sAzonosito.Replace(" ", "")

            Dim sAzon2 As String
            Dim sKuldTip As String

            If modImpErt.CsakBetu(Right(sAzonosito, 2)) Then
                sAzon2 = Right(sAzonosito, 2)
            Else
                sAzon2 = ""
            End If
            sKuldTip = Left(sAzonosito, 2)

            Dim oTXS As ClsStr1.sclsTipusXSzolg

            oTXS = GetTipusXSzolg(sAzonosito)
            ' No matching record gives an empty string rather than an error.
            If oTXS Is Nothing Then Return ""

            Return oTXS.sKotKSz

Vege:
            ' Any runtime error is raised again with the same number, and the function name is
            ' prefixed to its description.
            Err.Raise(Err.Number, , "-IPHNET-.clsImpErtGlobal..GetKotKSz } " & Err.Description)

        End Function

        Public Shared Function GetKezelesiModFromAzonosito(ByVal sAzonosito As String, Optional ByVal sAlapSzolgId As String = "") As Integer

            'Ha szakmailag lehetséges, akkor levivel visszaadja a kézésedi módot

            '0: <Nincs megadva>
            '1: <Külföldi>
            '2: <POB2 kezelésű>
            '3: <Mix kezelésű>

            On Error GoTo Vege

            Dim iKezMod As Integer = 0

            sAzonosito = sAzonosito.Replace(" ", "")

            ' The lookup is made on the whole identifier.
            Dim oTipusXSzolg As sclsTipusXSzolg = GetTipusXSzolg(sAzonosito)

            ' Without a matching record the result stays 0, whatever sAlapSzolgId is.
            If Not oTipusXSzolg Is Nothing Then
                iKezMod = oTipusXSzolg.iKezelesiMod

                'Ha kell, lekéri az alapszolgáltatás alapján a POB1-es part is 3-as kezelési módra állítása
                If iKezMod <> 3 Then
                    ' Only modes other than 3 can change. A non-empty sAlapSzolgId overrides the
                    ' record's mode with 3 when that basic service has mode 3, and with 2
                    ' otherwise; for example, record mode 1 with a basic service of mode 0 gives
                    ' 2.
                    If Not sAlapSzolgId = "" Then

                        If clsPBFGlobal.AlapSzolg(sAlapSzolgId).iKezelesiMod = 3 Then
                            iKezMod = "3"
                        Else
                            iKezMod = "2"
                        End If

                    End If
                End If

            End If

            Return iKezMod

Vege:
            Err.Raise(Err.Number, , "-IPHNET-.clsImpErtGlobal..GetKezelesiModFromAzonosito } " & Err.Description)

        End Function

        Public Sub New()

            Try
                Dim oSzolgParam As New sclsSzolgParam
                oSzolgParam.sSzolgId = "A_121_CSG"
                oSzolgParam.sParNev = "CDV_Ell"

                ' The package check digit is enabled when the parameter value converts to the
                ' decimal 1, and any other number disables it. A missing parameter or any
                ' exception, including a non-numeric value, leaves it enabled.
                If oSzolgParam.Retrieve(True) Then
                    If CDec(oSzolgParam.sParErtek) = 1 Then
                        mbCsomagCDV = True
                    Else
                        mbCsomagCDV = False
                    End If
                Else
                    mbCsomagCDV = True
                End If
            Catch ex As Exception
                mbCsomagCDV = True
            End Try

        End Sub


        ' ------------------------------
        ' Bankszámlaszám érvényesség ellenörző
        ' ------------------------------
        Public Shared Function BankszamlaszamCDV(ByVal sSzam As String, Optional ByRef sHibaleiras As String = "", Optional ByVal bKellCDV As Boolean = True) As Boolean

            On Error GoTo Vege

            ' The result starts as False, so each Exit Function before the end returns False with
            ' the reason in sHibaleiras.
            BankszamlaszamCDV = False

            ' Ha tartalmazza a - jelet, akkor a megfelelő helyeken kell hogy legyen a - jel!
            If InStr(sSzam, "-") > 0 Then
                ' A - jel csak a 9 pozíciókban van
                If (InStr(sSzam, "-") = 9 And InStrRev(sSzam, "-") = 9) Or (InStr(sSzam, "-") = 9 And InStrRev(sSzam, "-") = 18) Then
                    ' Reached only when the first hyphen is at position 9 and the last at 9 or 18,
                    ' as in 12345678-12345678. All hyphens are then removed, which gives 16 digits
                    ' in that example.
                    sSzam = sSzam.Replace("-", "")
                    ' jó
                Else
                    sHibaleiras = "Nem értelmezhető bankszámlaszám!"
                    Exit Function
                End If
            End If

            ' Most már csak a szám maradt
            If Not (CsakSzamEsCsillag(sSzam) And (Len(sSzam) = 16 Or Len(sSzam) = 24)) Then
                ' After hyphen removal the number must pass CsakSzamEsCsillag and be 16 or 24
                ' characters long.
                sHibaleiras = "Nem értelmezhető bankszámlaszám!"
                Exit Function
            End If


            If bKellCDV Then
                ' CDV ellenőrzés csak számokra és esetleg csillagra hajtható végre rendesen
                Dim sElsoNyl As String = Mid(sSzam, 1, 8)
                Dim sMasodikNyl As String = Mid(sSzam, 9)

                ' An asterisk anywhere skips the check-digit test, so such numbers pass on format
                ' alone.
                If InStr(sSzam, "*") = 0 Then
                    If Not BankszlaszamInner(sElsoNyl) Or Not BankszlaszamInner(sMasodikNyl) Then
                        sHibaleiras = "Nem jó a bankszámlaszám!"
                        Exit Function
                    End If
                End If
            End If


            BankszamlaszamCDV = True

            Exit Function
Vege:
            ' Errors are raised again with the function name prefixed.
            Err.Raise(Err.Number, , "-IPHNET-.BankszamlaszamCDV } " & Err.Description)


        End Function

        ''' <summary>
        ''' Weights every digit before the last by 9, 7, 3, 1 in a repeating cycle. It then takes 10
        ''' minus the sum modulo 10, with 10 becoming 0, and compares the result with the last
        ''' digit. For 12345676 the first seven digits give 9+14+9+4+45+42+21 = 144, so the check
        ''' digit is 10 - 4 = 6 and the block passes, while 12345678 fails.
        ''' </summary>
        Private Shared Function BankszlaszamInner(ByVal sSzam As String) As Boolean

            Dim i As Int16
            Dim iCDV As Decimal

            For i = 1 To Len(sSzam) - 1
                Select Case i Mod 4
                    Case 1
                        iCDV = iCDV + CShort(Mid(sSzam, i, 1)) * 9
                    Case 2
                        iCDV = iCDV + CShort(Mid(sSzam, i, 1)) * 7
                    Case 3
                        iCDV = iCDV + CShort(Mid(sSzam, i, 1)) * 3
                    Case 0
                        iCDV = iCDV + CShort(Mid(sSzam, i, 1)) * 1
                End Select
            Next

            iCDV = 10 - iCDV Mod 10

            If iCDV = 10 Then iCDV = 0

            If iCDV = CDec(Right(sSzam, 1)) Then
                Return True
            Else
                Return False
            End If

        End Function

    End Class

    Public Class clsImpErtGlobal

        ''' <summary>
        ''' Shared instance, created on the first read of objImpErt.
        ''' </summary>
        Private Shared mobjImpert As clsImpErt

        ''' <summary>
        ''' Import típusú leolvasások bemenetének kiértékelésére szolgáló segédosztály
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property objImpErt() As clsImpErt
            Get

                ' Created once, on first access, with SetCDV(True). Later reads return the same
                ' instance, so changes made through it are seen by every caller.
                If mobjImpert Is Nothing Then
                    mobjImpert = New clsImpErt
                    mobjImpert.SetCDV(True)
                End If

                Return mobjImpert

            End Get
        End Property

    End Class

End Namespace
