' Holds a variant record: an ID, a name, three flags, an order number, a clsAlapszolg, a starting
' clsKulonszolg and an optional collection of selectable clsKulonszolg items. OsszesAlapErtKSz
' follows the AlapErtKSz links from the starting item and gathers every item on that chain.
' ValaszthatoKSz returns the collection handed in through colKulonSzolg, which is Friend and
' write-only, so only code in the same assembly can supply it.
Imports Cimiratkitolto.Model

Namespace DralaTo
''' <summary>
''' Az ZallaZa.dll és a SzolgAdatLekerdezLib.dll közös tulajdonságokkal rendlező osztálya
''' </summary>
''' <remarks></remarks>
Public Class clsSzolgValtozat
    Private msValtozatId, msNev As String

    Private mbKezb As Boolean

    '''''Kiem. BPU szempontjából
    Private mbGP As Boolean

    Private mbFP As Boolean

    '''''Kiem. BPU szempontjából
    Private miSorrend As Short

    Private moAlapSzolg As clsAlapszolg

    '''''Kiem. BPU szempontjából
    Private moAlapErtKSz As clsKulonszolg

    Private mcolValaszthatoKSzok _
     As colboKulonszolg

    Public Overloads Property sValtozatId() As String
        Get
            sValtozatId = msValtozatId
        End Get
        Set(ByVal Value As String)
            msValtozatId = Value
        End Set
    End Property

    Public Overloads Property sNev() As String
        Get
            sNev = msNev
        End Get
        Set(ByVal Value As String)
            msNev = Value
        End Set
    End Property

    Public Overloads Property bKezb() As Boolean
        Get
            bKezb = mbKezb
        End Get
        Set(ByVal Value As Boolean)
            mbKezb = Value
        End Set
    End Property

    Public Overloads Property bFP() As Boolean
        Get
            bFP = mbFP
        End Get
        Set(ByVal Value As Boolean)
            mbFP = Value
        End Set
    End Property

    Public Overloads Property bGP() As Boolean
        Get
            bGP = mbGP
        End Get
        Set(ByVal Value As Boolean)
            mbGP = Value
        End Set
    End Property

    Public Overloads Property iSorrend() As Short
        Get
            iSorrend = miSorrend
        End Get
        Set(ByVal Value As Short)
            miSorrend = Value
        End Set
    End Property

    Public Overloads Property AlapSzolg() As clsAlapszolg
        Get
            AlapSzolg = moAlapSzolg
        End Get
        Set(ByVal Value As clsAlapszolg)
            moAlapSzolg = Value
        End Set
    End Property

    Public Overloads Property AlapErtKSz() As clsKulonszolg
        Get
            AlapErtKSz = moAlapErtKSz
        End Get
        Set(ByVal Value As clsKulonszolg)
            moAlapErtKSz = Value
        End Set
    End Property

    Friend WriteOnly Property colKulonSzolg() As colboKulonszolg
        Set(ByVal Value As colboKulonszolg)
            mcolValaszthatoKSzok = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new collection in chain order, each item keyed by its sKSzolgId and sSzolgCsopKod
    ''' joined with "#". For example, an item with ID "K1" and group "G" whose AlapErtKSz leads to
    ''' one with ID "K2" and group "G" and no further link yields entries keyed "K1#G" and "K2#G".
    ''' Any error is raised again with the same number, prefixed by the type and method name.
    ''' </summary>
    Friend Function OsszesAlapErtKSz() As colboKulonszolg
        On Error GoTo hiba
        Dim currKSz As clsKulonszolg
        Dim colValaszthatoKSz As New colboKulonszolg
        'A legkisebb AlapErtKSz-ből felfelé végignézzük.
        'A Valaszthato colboKulonszolgnak egyezőségre ellenőrző kulcsa
        'nincs, így duplikálódás nem zárható ki, de nem is szűrjük

        currKSz = moAlapErtKSz
        While Not currKSz Is Nothing
            colValaszthatoKSz.Add(currKSz, _
            currKSz.sKSzolgId & "#" & currKSz.sSzolgCsopKod)
            currKSz = currKSz.AlapErtKSz
        End While
        currKSz = Nothing

        ' When moAlapErtKSz is Nothing, callers get Nothing rather than an empty collection, so
        ' they must test for Nothing instead of Count.
        If colValaszthatoKSz.Count = 0 Then
            colValaszthatoKSz = Nothing
        End If

        OsszesAlapErtKSz = colValaszthatoKSz
        colValaszthatoKSz = Nothing
        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".OsszesAlapErtKSz }" & Err.Description)
    End Function

    ''' <summary>
    ''' Returns the stored collection itself, which is Nothing until colKulonSzolg has been set.
    ''' </summary>
    Public Function ValaszthatoKSz() As colboKulonszolg
        On Error GoTo hiba
        ValaszthatoKSz = mcolValaszthatoKSzok
        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & "ValaszthatoKSz. }" & Err.Description)
    End Function
End Class
End Namespace
