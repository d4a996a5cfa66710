''' <summary>
''' Take Lock, draw numbers per category, then call ReleaseLock.
''' </summary>
Public Interface ISorszamLock
    Function Lock() As String
    ReadOnly Property bIsDummy() As Boolean
    Function AktualisSorszamElhasznal(iRagszamKategoria As Integer) As Integer
    Sub ReleaseLock()
End Interface
