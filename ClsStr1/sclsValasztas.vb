' Holds one choice entry identified by a list name and a code, with a name, short name and
' parameter text. GetKey joins list and code with "#", so Retrieve searches
' clsPOBGlobal.gsocolValasztas for "#list#code", for example "#Nem#1-00", and copies the five
' public fields onto this instance, leaving Id and TorzsadatVerzioId untouched.
Option Explicit On

Imports System.ComponentModel.DataAnnotations
Public Class sclsValasztas
    Inherits sclsBase

#Region " Generated Code from excel conversion "
    Private _Id As Int64
    Private _TorzsadatVerzioId As Int64
    Public sLista As String ' PK, A választások csoportosítása, vagy elkülönítése, pl.: Nem, Nyelv.
    Public sKod As String ' PK, 1-00
    Public sNev As String ' Megnevezés
    Public sRovNev As String ' Rövid név, hosszú elnevezés esetén
    Public sParam As String ' Paraméter, grafikus felület által lehetővé tett konverzió céljából

    Public Function GetKey() As String
        Return String.Format("{0}#{1}", Me.sLista, Me.sKod)
    End Function
    ''' <summary>
    ''' With bSilent True a missing entry returns False; otherwise it throws, and a cached entry of
    ''' another type throws InvalidCastException.
    ''' </summary>
    Public Function Retrieve(ByVal bSilent As Boolean) As Boolean
        Dim bFound As Boolean
        Dim obj As sclsValasztas

        If POB.clsPOBGlobal.gsocolValasztas.Contains("#" & Me.GetKey()) Then
            obj = POB.clsPOBGlobal.gsocolValasztas.Item("#" & Me.GetKey())
            Me.sLista = obj.sLista
            Me.sKod = obj.sKod
            Me.sNev = obj.sNev
            Me.sRovNev = obj.sRovNev
            Me.sParam = obj.sParam
            bFound = True
        Else
            If bSilent Then
                bFound = False
            Else
                Throw New Exception("sclsValasztas retrieve failed.")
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

#End Region

End Class
