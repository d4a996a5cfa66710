' Plain sclsBase-derived record of auto-properties with no logic.
Imports System.ComponentModel.DataAnnotations

Public Class sclsPostaiTermek
    Inherits sclsBase
    ''' <summary>
    ''' KeyAttribute makes the String sPTermekId the entity key rather than a numeric Id.
    ''' </summary>
    <Key()>
    Public Property sPTermekId As String
    Public Property sNev As String
    Public Property sRovNev As String

    Public Property sSzolgCsop As String
    Public Property bFpAdatrogz As Boolean
    Public Property bGpAdatrogz As Boolean
    Public Property iSorrend As Int32
End Class
