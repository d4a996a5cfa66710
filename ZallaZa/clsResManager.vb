''' <summary>
''' Messages and names by id. The id (a message number or a service code) is the key in the part's
''' own string resources; an id with no text there gives the id itself.
''' </summary>
Public Class clsResManager

    Public Shared Function GetString(ByVal vKey As Object) As String
        Dim sKey As String = CStr(vKey)
        Dim sText As String = My.Resources.ResourceManager.GetString(sKey, My.Resources.Culture)
        If sText Is Nothing Then
            Return sKey
        End If
        Return sText
    End Function

End Class
