' Holds one reference record with an Id, a version id, a code, a full name and a short name.
' GetKey uses the code alone, and Retrieve looks up "#" plus that key in
' clsPOBGlobal.gsocolHulladek and copies the stored record's code and names onto this instance. Id
' and TorzsadatVerzioId are never copied, so they keep whatever this instance already had.
Option Explicit On

Imports System.ComponentModel.DataAnnotations
Public Class sclsHulladek
    Inherits sclsBase

#Region " Generated Code from excel conversion "

    Private _Id As Int64
    Private _TorzsadatVerzioId As Int64
    Private _sEWCKod As String
    Private _sMegnevezes As String
    Private _sRovidNev As String

    ''' <summary>
    ''' A code of Nothing gives "", so the lookup key becomes just "#".
    ''' </summary>
    Public Function GetKey() As String
        Return String.Format("{0}", Me.sEWCKod)
    End Function

    ''' <summary>
    ''' With bSilent True a missing key returns False; otherwise it throws. A found entry that is
    ''' not an sclsHulladek makes the assignment throw InvalidCastException.
    ''' </summary>
    Public Function Retrieve(ByVal bSilent As Boolean) As Boolean
        Dim bFound As Boolean
        Dim obj As sclsHulladek

        If POB.clsPOBGlobal.gsocolHulladek.Contains("#" & Me.GetKey()) Then
            obj = POB.clsPOBGlobal.gsocolHulladek.Item("#" & Me.GetKey())
            Me.sEWCKod = obj.sEWCKod
            Me.sMegnevezes = obj.sMegnevezes
            Me.sRovidNev = obj.sRovidNev

            bFound = True
        Else
            If bSilent Then
                bFound = False
            Else
                Throw New Exception("sclsHulladek retrieve failed.")
            End If
        End If

        Retrieve = bFound
    End Function

    Public Sub New()
    End Sub


    <Key()> _
    Public Property Id() As Int64
        Get
            Return _Id
        End Get
        Set(value As Int64)
            _Id = value
        End Set
    End Property
    Public Property TorzsadatVerzioId() As Int64
        Get
            Return _TorzsadatVerzioId
        End Get
        Set(value As Int64)
            _TorzsadatVerzioId = value
        End Set
    End Property
    ' PK, Kód
    Public Property sEWCKod() As String
        Get
            Return _sEWCKod
        End Get
        Set(value As String)
            _sEWCKod = value
        End Set
    End Property
    ' Megnevezés
    Public Property sMegnevezes() As String
        Get
            Return _sMegnevezes
        End Get
        Set(value As String)
            _sMegnevezes = value
        End Set
    End Property
    ' rövid név
    Public Property sRovidNev() As String
        Get
            Return _sRovidNev
        End Get
        Set(value As String)
            _sRovidNev = value
        End Set
    End Property

#End Region

End Class
