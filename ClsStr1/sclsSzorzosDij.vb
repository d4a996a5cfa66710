Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Multiplied fee row: dSzorzo times the base named by sSzorzando (ALAPDIJ or TELJESDIJ).
''' </summary>
Public Class sclsSzorzosDij
    Inherits sclsBase

    <Key()> Public Property Id() As Long
    Public Property TorzsadatVerzioId() As Long
    Public Property sSzolg() As String
    Public Property sSzolgCsopKod() As String
    Public Property sRelacio() As String
    Public Property sTipus() As String
    ''' <summary>
    ''' Names the amount that dSzorzo multiplies. In the tests, K_TER with ALAPDIJ and 0.5 adds 1250
    ''' to a 2500 base fee.
    ''' </summary>
    Public Property sSzorzando() As String
    Public Property dSzorzo() As Decimal
    Public Property sSAPCikk() As String
    Public Property sSAPKond() As String
    Public Property sMegallFuggo() As String

    Public Function GetKey() As String
        ' A four-field key of service, group, relation and type; sSzorzando and dSzorzo are not
        ' part of it.
        Return String.Format("{0}#{1}#{2}#{3}", Me.sSzolg, Me.sSzolgCsopKod, Me.sRelacio, Me.sTipus)
    End Function

    Public Function GetCopy() As sclsSzorzosDij
        Return DirectCast(Me.MemberwiseClone, sclsSzorzosDij)
    End Function

    Public Sub New()
    End Sub
End Class
