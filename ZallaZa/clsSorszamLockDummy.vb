''' <summary>
''' Uses no storage or lock: Lock returns an empty string, ReleaseLock does nothing, bIsDummy is
''' True, and draws return 1, 2, 3 and so on per instance, whatever category is passed.
''' </summary>
Public Class clsSorszamLockDummy
    Implements ISorszamLock

    Private _lAktualisSorszam As Integer = 1

    Public Function Lock() As String Implements ISorszamLock.Lock
        Return ""
    End Function

    Public ReadOnly Property bIsDummy As Boolean Implements ISorszamLock.bIsDummy
        Get
            Return True
        End Get
    End Property

    Public Sub ReleaseLock() Implements ISorszamLock.ReleaseLock

    End Sub

    Public Function AktualisSorszamElhasznal(iRagszamKategoria As Integer) As Integer Implements ISorszamLock.AktualisSorszamElhasznal
        Dim lTemp As Integer = _lAktualisSorszam
        _lAktualisSorszam = _lAktualisSorszam + 1
        Return lTemp
    End Function
End Class
