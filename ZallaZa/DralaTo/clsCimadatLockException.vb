' Exception type carrying only a message supplied by the caller.
Namespace DralaTo
Public Class clsCimadatLockException
    Inherits ApplicationException
    Public Sub New(ByVal message As String)
        ' The base constructor stores the text, which the Message property then returns.
        MyBase.New(message)
    End Sub
End Class
End Namespace
