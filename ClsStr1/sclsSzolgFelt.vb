' Plain sclsBase-derived record laying out five numbered slots as flat properties rather than a
' collection; slot N holds code sFKodN and Decimals dAEN, dFEN, dASN and dFSN.
Imports System.ComponentModel.DataAnnotations

Public Class sclsSzolgFelt
    Inherits sclsBase
    ''' <summary>
    ''' Same Long Id key and TorzsadatVerzioId pair as sclsAFAKulcs.
    ''' </summary>
    <Key()>
    Public Property Id As Long
    Public Property TorzsadatVerzioId As Long
    Public Property sSzolg As String
    Public Property sSzolgCsopKod As String
    Public Property sRelacio As String
    Public Property sOrszag As String
    Public Property sFKod1 As String
    ''' <summary>
    ''' Decimal keeps these values exact in base ten, with no binary rounding.
    ''' </summary>
    Public Property dAE1 As Decimal
    Public Property dFE1 As Decimal
    Public Property dAS1 As Decimal
    Public Property dFS1 As Decimal
    Public Property sFKod2 As String
    Public Property dAE2 As Decimal
    Public Property dFE2 As Decimal
    Public Property dAS2 As Decimal
    Public Property dFS2 As Decimal
    Public Property sFKod3 As String
    Public Property dAE3 As Decimal
    Public Property dFE3 As Decimal
    Public Property dAS3 As Decimal
    Public Property dFS3 As Decimal
    Public Property sFKod4 As String
    Public Property dAE4 As Decimal
    Public Property dFE4 As Decimal
    Public Property dAS4 As Decimal
    Public Property dFS4 As Decimal
    Public Property sFKod5 As String
    Public Property dAE5 As Decimal
    Public Property dFE5 As Decimal
    Public Property dAS5 As Decimal
    Public Property dFS5 As Decimal
    ''' <summary>
    ''' The five sFiz strings sit apart from the numbered blocks above, and nothing in this class
    ''' ties them to those blocks beyond the shared digit.
    ''' </summary>
    Public Property sFiz1 As String
    Public Property sFiz2 As String
    Public Property sFiz3 As String
    Public Property sFiz4 As String
    Public Property sFiz5 As String
End Class
