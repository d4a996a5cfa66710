' Orders strings by their second and sixth '#'-separated fields, joined with '#' and compared with
' String.Compare; strings with fewer than six fields raise an index error.
Namespace DralaTo

Public Class ModulComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim vs As String = CStr(x)
        Dim xs As String = CStr(y)
        Dim s As String = vs.Split("#"c)(1)
        Dim s1 As String = xs.Split("#"c)(1)
        s &= "#" & vs.Split("#"c)(5)
        s1 &= "#" & xs.Split("#"c)(5)
        Return String.Compare(s, s1)
    End Function
End Class


End Namespace
