' Plain data record extending sclsBase with auto-properties and no logic; every member except
' iKezelesiMod, Id and bIsExtra is a String.
Imports System.ComponentModel.DataAnnotations

Public Class sclsKulonSzolg
    Inherits sclsBase

    Public Property sKSzolgId As String
    Public Property sSzolgCsopKod As String
    Public Property sNev As String
    Public Property sKSzolgKod As String
    Public Property sAFAId As String
    Public Property sAlapKSzolg As String
    Public Property sKizartKSzolgok As String
    Public Property iKezelesiMod As Int32
    Public Property sErtRelacio As String
    Public Property sRovKod As String
    Public Property sGombNev As String
    Public Property sCsereKSzolgok As String
    Public Property sTartKSzolgok As String
    Public Property sCimDijKisero As String
    ''' <summary>
    ''' KeyAttribute makes Id the entity key, not the string sKSzolgId, and its position after the
    ''' other properties does not matter.
    ''' </summary>
    <Key()>
    Public Property Id As Int64
    Public Property bIsExtra As Boolean
    Public Property sImportKod As String
End Class
