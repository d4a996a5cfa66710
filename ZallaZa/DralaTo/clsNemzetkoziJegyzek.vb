Imports Cimiratkitolto.Model
Imports ClsStr1
Imports Cimiratkitolto.DataRepository

Namespace DralaTo

Partial Public Class clsNemzetkoziJegyzek


    ''' <summary>
    ''' Visszaadja a kért vonalkódú (refszám nélküli) kuldeményt, egyébként nothing-t
    ''' </summary>
    ''' <param name="iRagszam"></param>
    ''' <returns></returns>
    Public Function getNemInverzKuldemeny(ByVal iRagszam As Long) As clsNemzetkoziBase
        For Each oKuld In moKuldemenyek
            ' Inverse shipments carry the same barcode as their counterpart, so they are skipped.
            ' The first non-inverse match in list order is returned.
            If oKuld.Entity.Ragszam = iRagszam AndAlso Not oKuld.isInverz() Then Return oKuld
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Frissíti a moKuldemenyek-ben szereplő inverz küldeményekmhez a hozzájuk tartozó non inverz küldeményre mutató referenciát (a vonalkód alapján)
    ''' </summary>
    Friend Sub UpdateInverzKapcsolodoKuldemenyek()
        For Each oKuld In moKuldemenyek
            If oKuld.isInverz() Then
                ' When no non-inverse shipment has this barcode, the link is set to Nothing, which
                ' clears any earlier link.
                Dim oNemInverz = Me.getNemInverzKuldemeny(oKuld.Entity.Ragszam)
                oKuld.oInverzKapcsolodoKuldemenye = oNemInverz
            End If
        Next
    End Sub

    ''' <summary>
    ''' Kitorli az összes kapcsolodo inverz kuldemenyt a listaban szereplo kuldemenyhez
    ''' </summary>
    ''' <param name="xoMarNemApa"></param>
    Friend Sub ClearKapcsolodoInverz(ByVal xoMarNemApa As clsNemzetkoziBase)
        For Each oKuld In moKuldemenyek
            ' Drops every reference to the given shipment so that no inverse shipment points at
            ' one that is no longer its parent.
            If oKuld.oInverzKapcsolodoKuldemenye IsNot Nothing AndAlso oKuld.oInverzKapcsolodoKuldemenye.Equals(xoMarNemApa) Then
                oKuld.oInverzKapcsolodoKuldemenye = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Visszaadja a kért cimzésű (ill. irányítószámú) küldeményt, amely tartalmazza a hozzá tartozó inverz refszámot
    ''' </summary>
    ''' <param name="oCim"></param>
    ''' <returns></returns>
    Public Function getNemInverzKuldemeny(ByVal oCim As clsCim) As clsNemzetkoziBase
        For Each oKuld In moKuldemenyek
            ' The match requires a non-inverse shipment that is not already an inverse parent, has
            ' the same full recipient address and has the A_125_HAR base service.
            If Not oKuld.isInverz() AndAlso oKuld.GetCimzett().sTeljesCim = oCim.sTeljesCim And Not oKuld.bInverzApa And oKuld.AlapSzolg.sSzolgId = "A_125_HAR" Then Return oKuld
        Next
        Return Nothing
    End Function

End Class

End Namespace
