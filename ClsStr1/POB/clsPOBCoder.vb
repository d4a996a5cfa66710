' Shared functions turn dates, strings, booleans, decimals and integers into a compact text form
' and back, with each Encode function paired with a Decode function that accepts its output. No
' state is kept between calls, so they may be called in any order. Empty input usually decodes to
' the type's zero value, while malformed input raises a plain Exception or a conversion exception.
Option Explicit On
Option Strict Off

Imports System.Text


#Region "Pob coder functions"
Namespace POB


Public Class clsPOBCoder

    'dátum kódolása, 8 karakteres string, ahol év (4), hó (2) nap (2)
    Public Shared Function EncodeDate(ByVal xDate As Date) As String

        ' New Date(0) converts to OA date 0, so the unset date that DecodeDate returns for "" or
        ' "0" is written back as an empty string.
        If xDate.ToOADate = 0 Then
            EncodeDate = ""
        Else
            ' The result is eight digits: four for the year, two for the month, two for the day.
            EncodeDate = xDate.ToString("yyyyMMdd")
        End If
    End Function


    Public Shared Function DecodeDate(ByVal xDate As String) As Date
        ' Both "" and "0" mean no date and give New Date(0), matching what EncodeDate writes for
        ' an unset date.
        If xDate = "" Or xDate = "0" Then
            DecodeDate = New Date(0)
        Else

            If Len(xDate) <> 8 Then Throw New Exception("Hibás dátum!")

            ' Characters 1-4 are read as the year, 5-6 as the month and 7-8 as the day; a
            ' non-numeric part makes CInt throw.
            DecodeDate = DateSerial(CInt(Left(xDate, 4)), CInt(Mid$(xDate, 5, 2)), CInt(Right(xDate, 2)))
        End If
    End Function

    ''' <summary>
    ''' Escapes the characters the decoder treats specially and every character code up to 35, so
    ''' "&amp;", "=" and "!" appear in the result only as escape leaders; Nothing gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function EncodeString(ByRef theLiteral As String) As String
        Dim encodedString As New StringBuilder("")

        If Not (theLiteral Is Nothing) Then

            For Each c As Char In theLiteral.ToCharArray
                If c = "&" Then
                    encodedString.Append("&1")
                ElseIf c = "'" Then
                    encodedString.Append("&2")
                ElseIf c = "<" Then
                    encodedString.Append("=1")
                ElseIf c = "=" Then
                    encodedString.Append("=2")
                ElseIf c = ">" Then
                    encodedString.Append("=3")
                ElseIf Asc(c) <= 9 Then ' 0-9 -> !0-!9
                    encodedString.Append("!")
                    encodedString.Append(Chr(48 + Asc(c)))
                ElseIf Asc(c) <= 35 Then  ' 10-35 -> !A-!Z
                    encodedString.Append("!")
                    encodedString.Append(Chr(55 + Asc(c)))
                Else
                    encodedString.Append(c)
                End If
            Next
        End If
        Return encodedString.ToString
    End Function


    ''' <summary>
    ''' Reverses EncodeString by scanning one character at a time and expanding each two-character
    ''' escape. Text with no "&amp;", "!" or "=" is returned as it is, without scanning.
    ''' </summary>
    Public Shared Function DecodeString(ByRef theLiteral As String) As String

        Dim decodedString As String
        Dim i As Integer
        Dim sCurChar As String
        Dim iLen As Integer

        If InStr(1, theLiteral, "&") Or InStr(1, theLiteral, "!") Or (InStr(1, theLiteral, "=") > 0) Then

            decodedString = ""
            iLen = Len(theLiteral)

            ' A marker in the last position has no character after it, so it is rejected before
            ' the scan starts.
            If Right(theLiteral, 1) = "!" Or Right(theLiteral, 1) = "=" Or Right(theLiteral, 1) = "&" Then
                Throw New Exception("DecodeString: " & theLiteral)
            End If

            i = 1
            While i <= iLen
                sCurChar = Mid(theLiteral, i, 1)
                If sCurChar = "&" Then
                    i = i + 1
                    sCurChar = Mid(theLiteral, i, 1)
                    If sCurChar = "1" Then
                        decodedString = decodedString & "&"
                    ElseIf sCurChar = "2" Then
                        decodedString = decodedString & "'"
                    Else
                        Throw New Exception("DecodeString: " & theLiteral)
                    End If
                ElseIf sCurChar = "=" Then
                    i = i + 1
                    sCurChar = Mid(theLiteral, i, 1)
                    If sCurChar = "1" Then   ' <
                        decodedString = decodedString & "<"
                    ElseIf sCurChar = "2" Then  ' =
                        decodedString = decodedString & "="
                    ElseIf sCurChar = "3" Then  ' >
                        decodedString = decodedString & ">"
                    Else
                        Throw New Exception("DecodeString: " & theLiteral)
                    End If
                ElseIf sCurChar = "!" Then
                    i = i + 1
                    sCurChar = Mid(theLiteral, i, 1)
                    ' The character after "!" is not checked: digits map back to codes 0-9 by
                    ' subtracting 48, anything else by subtracting 55, so "!A" gives code 10 and
                    ' "!Z" gives 35.
                    If Asc(sCurChar) <= Asc("9") Then
                        decodedString = decodedString & Chr(Asc(sCurChar) - 48)
                    Else
                        decodedString = decodedString & Chr(Asc(sCurChar) - 55)
                    End If
                Else
                    decodedString = decodedString & sCurChar
                End If
                ' Together with the increment inside an escape branch, this moves two positions
                ' per escape pair and one per plain character.
                i = i + 1
            End While
            DecodeString = decodedString
        Else
            DecodeString = theLiteral
        End If
    End Function

    Public Shared Function EncodeBoolean(ByRef xBool As Boolean) As String
        If xBool Then
            EncodeBoolean = "1"
        Else
            EncodeBoolean = "0"
        End If
    End Function
    Public Shared Function DecodeBoolean(ByRef x As String) As Boolean
        ' Besides EncodeBoolean's "1" and "0" this accepts "True" and "False" in exactly that
        ' casing, and an empty string as False; anything else throws.
        Select Case x
            Case "1"
                DecodeBoolean = True
            Case "0"
                DecodeBoolean = False
            Case "False"
                DecodeBoolean = False
            Case "True"
                DecodeBoolean = True
            Case ""
                DecodeBoolean = False
            Case Else
                Throw New Exception("Decode boolean")
        End Select
    End Function
    ''' <summary>
    ''' Turns the Decimal into text with the current culture, then changes the first comma found
    ''' from position 2 on into a dot, so in a comma-decimal culture -3,75 is written as "-3.75".
    ''' </summary>
    Public Shared Function EncodeDouble(ByVal x As Decimal) As String

        Dim sTmp As String = x
        Dim lSepPoz As Short
        lSepPoz = CShort(InStr(2, sTmp, ",", CompareMethod.Binary))

        If lSepPoz >= 2 Then   ' vesszo van, es nem a legelso helyen (&H002c)
            sTmp = Left(sTmp, lSepPoz - 1) & "." & Mid(sTmp, lSepPoz + 1)
        End If

        EncodeDouble = sTmp
    End Function
    Public Shared Function DecodeDouble(ByVal x As String) As Decimal

        Dim bNUmeric As Boolean

        ' An empty string means zero rather than an error.
        If Len(x) = 0 Then
            DecodeDouble = 0
        Else

            DecodeDouble = decodeDecimal(x, bNUmeric)

            If Not bNUmeric Then
                Throw New Exception("DecodeDouble (Decimal), hibás érték: " & x)
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads text with either "." or "," as decimal separator by rewriting both to the current
    ''' culture's separator before CDec; on any failure it returns 0 and sets bNumeric False instead
    ''' of throwing. Since both characters become the same separator, a grouping separator is not
    ''' told apart from the decimal one.
    ''' </summary>
    Public Shared Function decodeDecimal(ByVal sDecimal As String, Optional ByRef bNumeric As Boolean = False) As Decimal
        Try
            If System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator = "," Then
                decodeDecimal = CDec(sDecimal.Replace(".", ","))
            Else
                decodeDecimal = CDec(sDecimal.Replace(",", "."))
            End If

            ' Whole values are replaced by their Int, which drops trailing zero decimals, so
            ' "12.00" becomes 12 rather than 12.00.
            If decodeDecimal = Int(decodeDecimal) Then ' integer
                decodeDecimal = Int(decodeDecimal)
            End If

            bNumeric = True
        Catch ex As Exception
            decodeDecimal = 0
            bNumeric = False
        End Try
    End Function
    ''' <summary>
    ''' Works on Integer despite its name, exactly like EncodeInteger.
    ''' </summary>
    Public Shared Function EncodeLong(ByVal x As Integer) As String
        Dim sTmp As String = x
        EncodeLong = sTmp
    End Function
    ''' <summary>
    ''' Empty text gives 0; other text goes through CInt, which throws on non-numeric or
    ''' out-of-range values.
    ''' </summary>
    Public Shared Function DecodeLong(ByRef x As String) As Integer
        If Len(x) = 0 Then
            DecodeLong = 0
        Else
            DecodeLong = CInt(x)
        End If
    End Function

    Public Shared Function EncodeInteger(ByVal x As Integer) As String
        Dim sTmp As String = CStr(x)
        EncodeInteger = sTmp
    End Function
    ''' <summary>
    ''' Same rules as DecodeLong.
    ''' </summary>
    Public Shared Function DecodeInteger(ByRef x As String) As Integer
        If Len(x) = 0 Then
            DecodeInteger = 0
        Else
            DecodeInteger = CInt(x)
        End If
    End Function
End Class

End Namespace
#End Region
