' Hands out consecutive numbers from a category's active range loaded through UnitOfWorkLocalDb,
' under a lock from LockManager. Lock must succeed before AktualisSorszamElhasznal, and each draw
' advances Utolso on a cached RagszamEntity and commits.
Imports Cimiratkitolto.DataRepository
Imports Cimiratkitolto.Model

Public Class clsSorszamLock
    Implements ISorszamLock

    Private mbLocked As Boolean = False
    Private oUW As UnitOfWorkLocalDb = New UnitOfWorkLocalDb()
    Private oLockEntinty As ILock

    Private oRagszam As RagszamEntity = Nothing

    ''' <summary>
    ''' Returns an empty string on success and the text from clsResManager.GetString(62) on refusal
    ''' or exception; only success sets mbLocked.
    ''' </summary>
    Public Function Lock() As String Implements ISorszamLock.Lock

        Try

            oLockEntinty = LockManager.createRagszamLock()

            If Not oLockEntinty.aquire() Then
                Return clsResManager.GetString(62)
            End If

            mbLocked = True

            Return ""
        Catch ex As Exception
            Return clsResManager.GetString(62)
        End Try

    End Function

    Public ReadOnly Property bIsDummy As Boolean Implements ISorszamLock.bIsDummy
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The cached entity is kept whatever the category, and is reloaded once when Utolso has
    ''' reached Zaro, e.g. Utolso 500 with Zaro 500; True means the entity in hand still has room.
    ''' </summary>
    Private Function GetAktivRagszam(iRagszamKategoria As Integer) As Boolean

        If oRagszam Is Nothing Then
            oRagszam = oUW.Ragszamok.GetAktivRagszam(iRagszamKategoria)
        End If

        If oRagszam IsNot Nothing Then
            If oRagszam.Utolso < oRagszam.Zaro Then
                Return True
            Else
                oRagszam = oUW.Ragszamok.GetAktivRagszam(iRagszamKategoria)
                If oRagszam IsNot Nothing Then
                    If oRagszam.Utolso < oRagszam.Zaro Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
        Else
            Return False
        End If

    End Function

    Public Function AktualisSorszamElhasznal(iRagszamKategoria As Integer) As Integer Implements ISorszamLock.AktualisSorszamElhasznal

        If Not mbLocked Then
            Throw New Exception(clsResManager.GetString(63))
        End If

        If Not GetAktivRagszam(iRagszamKategoria) Then
            Throw New Exception(clsResManager.GetString(55))
        End If

        ' Utolso 0 means nothing has been drawn yet: Kezdo 1000 sets it to 999, so the first
        ' number returned is 1000.
        If oRagszam.Utolso = 0 Then
            oRagszam.Utolso = oRagszam.Kezdo - 1
        End If

        oRagszam.Utolso += 1
        oUW.Commit()

        Return oRagszam.Utolso

    End Function

    Public Sub ReleaseLock() Implements ISorszamLock.ReleaseLock
        ' Clears mbLocked even without a prior Lock, so draws throw until Lock succeeds again.
        If oLockEntinty IsNot Nothing Then
            oLockEntinty.release()
        End If
        mbLocked = False
    End Sub
End Class
