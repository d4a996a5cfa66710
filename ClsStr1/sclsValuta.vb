' Holds one currency record: an identifier code, a name, a type text and a symbol, plus Id and
' version id properties. GetKey uses the code alone, and Retrieve looks up "#" plus that key in
' clsPOBGlobal.gsocolValuta and copies the four public fields onto this instance, leaving Id and
' TorzsadatVerzioId untouched.
Option Explicit On

Imports System.ComponentModel.DataAnnotations
Public Class sclsValuta
    Inherits sclsBase

#Region " Generated Code from excel conversion "
    Private _Id As Int64
    Private _TorzsadatVerzioId As Int64
    Public sValutanemId As String ' PK, ISO 4217, A vizsgált érték a *.JOV állomány az Áruval megegyezik.
    Public sNev As String ' Megnevezés
    Public sTipus As String ' Speciális Hír- és lapkiadvány vagy Hír- és lapkiadvány szolg. során igényelhető
    Public sJel As String ' Pénznemjel

    ''' <summary>
    ''' A code of Nothing gives "", so the lookup key becomes just "#".
    ''' </summary>
    Public Function GetKey() As String
        Return String.Format("{0}", Me.sValutanemId)
    End Function
    ''' <summary>
    ''' Returns False for a missing entry only when bSilent is True, else throws; the cached entry
    ''' must itself be an sclsValuta.
    ''' </summary>
    Public Function Retrieve(ByVal bSilent As Boolean) As Boolean
        Dim bFound As Boolean
        Dim obj As sclsValuta

        If POB.clsPOBGlobal.gsocolValuta.Contains("#" & Me.GetKey()) Then
            obj = POB.clsPOBGlobal.gsocolValuta.Item("#" & Me.GetKey())
            Me.sValutanemId = obj.sValutanemId
            Me.sNev = obj.sNev
            Me.sTipus = obj.sTipus
            Me.sJel = obj.sJel
            bFound = True
        Else
            If bSilent Then
                bFound = False
            Else
                Throw New Exception("sclsValuta retrieve failed.")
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
