Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Service parameter: a named value of a service (and service group), stored in gsocolSzolgParam
''' under "#" & sSzolgId & "#" & sSzolgCsopKod & "#" & sParNev.
''' </summary>
Public Class sclsSzolgParam
    Inherits sclsBase

    <Key()> Public Property Id() As Long
    Public Property TorzsadatVerzioId() As Long
    Public Property sSzolgId() As String
    Public Property sSzolgCsopKod() As String
    Public Property sParNev() As String
    Public Property sParErtek() As String

    Public Function GetKey() As String
        Return String.Format("{0}#{1}#{2}", Me.sSzolgId, Me.sSzolgCsopKod, Me.sParNev)
    End Function

    ''' <summary>
    ''' Copies the stored parameter's value into this instance. On a miss with bSilent set, it
    ''' returns False; otherwise it throws.
    ''' </summary>
    Public Function Retrieve(ByVal bSilent As Boolean) As Boolean
        If POB.clsPOBGlobal.gsocolSzolgParam.Contains("#" & Me.GetKey()) Then
            Dim obj As sclsSzolgParam = POB.clsPOBGlobal.gsocolSzolgParam.Item("#" & Me.GetKey())
            Me.sParErtek = obj.sParErtek
            Return True
        End If
        If bSilent Then
            Return False
        End If
        Throw New Exception("sclsSzolgParam retrieve failed.")
    End Function

    Public Sub New()
    End Sub
End Class
