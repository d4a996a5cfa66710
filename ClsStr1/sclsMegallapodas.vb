''' <summary>
''' Plain sclsBase-derived record using public fields rather than properties, so reflection that
''' reads properties only, such as data binding, skips them; only bETV is not a String.
''' </summary>
Public Class sclsMegallapodas
    Inherits sclsBase
    Public sPh As String
    Public sUgyfelId As String
    Public sMegallId As String
    Public sLeiras As String
    Public sFizMod As String
    Public sMegjegyzes As String
    Public sErtCim As String
    Public sPeriod As String
    Public bETV As Boolean
    Public sEUV As String
    Public sEUV1MN As String
    Public sEUVOrzIdo As String
    Public sDME As String
    Public sSOHOKedv As String
    Public sEUVDijTipus As String
    Public sExtra As String
    Public sEFJHit As String
End Class
