Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Base-service fee row: fees listed by weight or value limits, looked up in gsocolAlapSzolgDij.
''' </summary>
Public Class sclsAlapszolgDij
    Inherits sclsBase

    ''' <summary>
    ''' The data-annotations Key attribute marks this as the stored row's identity. GetKey leaves it
    ''' out.
    ''' </summary>
    <Key()> Public Property Id() As Long
    Public Property TorzsadatVerzioId() As Long
    Public Property sSzolg() As String
    Public Property sRelacio() As String
    Public Property sBizTipus() As String
    Public Property sKedv() As String
    Public Property sSzolgCsopKod() As String
    Public Property sVszlt() As String
    Public Property sMeret() As String
    Public Property sKezbHely() As String
    Public Property sKezbIdo() As String
    Public Property sFeldolg() As String
    Public Property sElsobbsegi() As String
    Public Property sFelvPhTip() As String
    Public Property sDijTipus() As String
    Public Property sMenny() As String
    ''' <summary>
    ''' In the tests, sSulyhatarok and sDijak are parallel comma-separated lists. Limits 1000,5000
    ''' with fees 1500,2500 charge a 3000 g item 2500 and an 800 g item 1500.
    ''' </summary>
    Public Property sSulyhatarok() As String
    Public Property sOsszeghatarok() As String
    Public Property sDijak() As String
    Public Property sSAPCikk() As String
    Public Property sSAPKond() As String
    Public Property sMegallFuggo() As String

    ''' <summary>
    ''' Joins the fourteen lookup fields with "#" in a fixed order and leaves out limits, fees, SAP
    ''' fields, Id and version. A Nothing field formats as empty, so a row with only sSzolg =
    ''' A_175_UZL gives A_175_UZL followed by thirteen "#".
    ''' </summary>
    Public Function GetKey() As String
        Return String.Format("{0}#{1}#{2}#{3}#{4}#{5}#{6}#{7}#{8}#{9}#{10}#{11}#{12}#{13}", _
                             Me.sSzolg, Me.sRelacio, Me.sBizTipus, Me.sKedv, Me.sSzolgCsopKod, _
                             Me.sVszlt, Me.sMeret, Me.sKezbHely, Me.sKezbIdo, Me.sFeldolg, _
                             Me.sElsobbsegi, Me.sFelvPhTip, Me.sDijTipus, Me.sMenny)
    End Function

    ''' <summary>
    ''' MemberwiseClone is shallow, but every property here is a string or number, so setting a
    ''' property on the copy leaves the original row unchanged.
    ''' </summary>
    Public Function GetCopy() As sclsAlapszolgDij
        Return DirectCast(Me.MemberwiseClone, sclsAlapszolgDij)
    End Function

    Public Sub New()
    End Sub
End Class
