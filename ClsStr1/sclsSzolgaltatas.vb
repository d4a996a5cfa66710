' Plain sclsBase-derived record of auto-properties with no logic, keyed by the string sSzolgId.
Imports System.ComponentModel.DataAnnotations

Public Class sclsSzolgaltatas
    Inherits sclsBase
    <Key()>
    Public Property sSzolgId As String
    Public Property sNev As String
    Public Property sRovNev As String
    Public Property sAFAId As String
    Public Property iKezelesiMod As Int32
    Public Property sErtRelacio As String
    Public Property bEloreBerment As Boolean
    Public Property sKezbSzolgId As String
    ''' <summary>
    ''' One String, and this class applies no format or splitting to it.
    ''' </summary>
    Public Property sAlapKSzolgok As String
End Class
