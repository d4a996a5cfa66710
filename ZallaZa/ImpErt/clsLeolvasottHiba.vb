' Error form of a read result, carrying the message text and a numeric error code that stays 0
' until set.
Namespace ImpErt

    Public Class clsLeolvasottHiba
        Inherits clsLeolvasottObjektum

        Private meHibakod As Integer = 0
        Public sHibaSzoveg As String = ""

        Public Property eHibakod() As Integer
            Get
                Return meHibakod
            End Get
            Set(ByVal value As Integer)
                meHibakod = value
            End Set
        End Property

    End Class

End Namespace
