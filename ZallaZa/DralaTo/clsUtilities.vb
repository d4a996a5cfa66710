' Looks up a named parameter by trying ever shorter prefixes of one code while the other code
' stays fixed, and returns the first value found.
Namespace DralaTo
Public Class clsUtilities
    ''' <summary>
    ''' Tries Left(sSzolgId, n) for n from full length down to 1 and stops at the first
    ''' Retrieve(True) that returns True. For "ABC" it tries "ABC", "AB", then "A"; an empty
    ''' sSzolgId, or no hit, gives "".
    ''' </summary>
    Public Shared Function GetSzolgParamLikeSzolgId(ByRef sSzolgId As String, ByRef sSzolgCsop As String, ByRef sParNev As String) As String
        GetSzolgParamLikeSzolgId = ""
        Dim ii As Long
        Dim oSzPar As New ClsStr1.sclsSzolgParam
        For ii = Len(sSzolgId) To 1 Step -1
            oSzPar.sSzolgId = Left(sSzolgId, ii)
            oSzPar.sSzolgCsopKod = sSzolgCsop
            oSzPar.sParNev = sParNev
            If oSzPar.Retrieve(True) Then
                GetSzolgParamLikeSzolgId = oSzPar.sParErtek
                Exit For
            End If
        Next ii
    End Function

    ''' <summary>
    ''' Same search, but the group code is shortened while sSzolgId stays whole.
    ''' </summary>
    Public Shared Function GetSzolgParamLikeSzolgCsop(ByRef sSzolgId As String, ByRef sSzolgCsop As String, ByRef sParNev As String) As String
        Dim ii As Long
        Dim oSzPar As New ClsStr1.sclsSzolgParam
        Dim RetStr As String = ""
        For ii = Len(sSzolgCsop) To 1 Step -1
            oSzPar.sSzolgId = sSzolgId
            oSzPar.sSzolgCsopKod = Left(sSzolgCsop, ii)
            oSzPar.sParNev = sParNev
            If oSzPar.Retrieve(True) Then
                RetStr = oSzPar.sParErtek
                Exit For
            End If
        Next ii
        GetSzolgParamLikeSzolgCsop = RetStr
    End Function
End Class
End Namespace
