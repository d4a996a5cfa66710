' Holds one country record: an identifier code, a name, several text fields, a calling code, a
' Schengen flag and an inflected name, plus Id and version id properties. GetKey uses the code
' alone, and Retrieve finds "#" plus that key in clsPOBGlobal.gsocolOrszag and copies all ten
' public fields onto this instance. Id and TorzsadatVerzioId are left untouched, so they keep
' whatever this instance held before the call.
Option Explicit On

Imports System.ComponentModel.DataAnnotations
Public Class sclsOrszag
    Inherits sclsBase

#Region " Generated Code from excel conversion "
    Private _Id As Int64
    Private _TorzsadatVerzioId As Int64
    Public sOrszId As String ' PK, ISO 3166-1 kód, JOVAL
    Public sNev As String ' Az ország neve
    Public sLevVszlt As String ' Levélvissza szöveg
    Public sCsomVszlt As String ' Csomagvisszaszöveg
    Public sEMSVszlt As String ' EMS vissza szöveg
    Public sFaxVszlt As String ' FAX vissza szöveg
    Public sTavVszlt As String ' Távirat vissza szöveg
    Public sHivoKod As String ' Hívókód
    Public bShengeni As Boolean ' Shengeni igen/nem flag
    Public sNevA As String ' Az ország neve -a ragos alakban

    Public Function GetKey() As String
        Return String.Format("{0}", Me.sOrszId)
    End Function
    ''' <summary>
    ''' With bSilent True a missing key returns False; otherwise it throws. A found entry of another
    ''' record type makes the assignment throw InvalidCastException.
    ''' </summary>
    Public Function Retrieve(ByVal bSilent As Boolean) As Boolean
        Dim bFound As Boolean
        Dim obj As sclsOrszag

        ' The leading "#" must match the keys the cache was filled with, or every lookup misses.
        If POB.clsPOBGlobal.gsocolOrszag.Contains("#" & Me.GetKey()) Then
            obj = POB.clsPOBGlobal.gsocolOrszag.Item("#" & Me.GetKey())
            Me.sOrszId = obj.sOrszId
            Me.sNev = obj.sNev
            Me.sLevVszlt = obj.sLevVszlt
            Me.sCsomVszlt = obj.sCsomVszlt
            Me.sEMSVszlt = obj.sEMSVszlt
            Me.sFaxVszlt = obj.sFaxVszlt
            Me.sTavVszlt = obj.sTavVszlt
            Me.sHivoKod = obj.sHivoKod
            Me.bShengeni = obj.bShengeni
            Me.sNevA = obj.sNevA
            bFound = True
        Else
            If bSilent Then
                bFound = False
            Else
                Throw New Exception("sclsOrszag retrieve failed.")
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
