' Base result of reading an identifier, holding the read text and the source it came from.
' clsLeolvasottHiba derives from it to report failures. KiertekelAzon's return type is this class,
' and it returns a clsLeolvasottHiba on input that is too short.
Namespace ImpErt

    Public Class clsLeolvasottObjektum

        Private msLeolvasottSzoveg As String
        Private meForras As E_AzonositoForrasa

        Public Property sLeolvasottSzoveg() As String
            Get
                Return msLeolvasottSzoveg
            End Get
            Set(ByVal value As String)
                msLeolvasottSzoveg = value
            End Set
        End Property

        Public Property AzonositoForrasa() As E_AzonositoForrasa
            Get
                Return meForras
            End Get
            Set(ByVal value As E_AzonositoForrasa)
                meForras = value
            End Set
        End Property

        ''' <summary>
        ''' Source of the identifier. A new object reports Ismeretlen until AzonositoForrasa is set.
        ''' </summary>
        Public Enum E_AzonositoForrasa As Integer
            Ismeretlen = 0
            Manualis = -1
            KeziVonalkodOlvaso = 50
            SpeedyReader = 2
            LevelMerleg = 100
            CsomagMerleg = 101
            ImpErtGen = 1001
        End Enum

        ''' <summary>
        ''' Error code of a clsLeolvasottHiba; 0 means no code was set.
        ''' </summary>
        Public Enum E_Hibakod As Integer
            Hiba = 1
        End Enum

    End Class

End Namespace
