' Holds one base service's identifiers, names, handling mode, VAT key and related extra-service
' data as plain properties. It also resolves named parameters for that service from the shared
' parameter collection in ClsStr1.POB.clsPOBGlobal. GetParam builds both its keyed lookup and its
' fallback scan from msSzolgId, so that identifier must be set before parameters are read.
Namespace DralaTo
Public Class clsAlapszolg

    Private msSzolgId As String
    Private msNev As String
    Private miKezelesiMod As Short
    Private msErtelmezettRelacio As String
    Private msRovidNev As String
    Private mbEloreBermentesitheto As Boolean
    Private msKezbSzolgId As String

    ''' <summary>
    ''' The text form and the collection form of the related extra services are stored
    ''' independently, and setting one does not change the other.
    ''' </summary>
    Private msAlapKSzolgok As String
    Private mcolAlapKSzolgok As colboKulonszolg

    Public Property AFAKulcs As ClsStr1.sclsAFAKulcs

    Public Property colAlapKszolgok() As colboKulonszolg
        Get
            colAlapKszolgok = mcolAlapKSzolgok
        End Get
        Set(ByVal Value As colboKulonszolg)
            mcolAlapKSzolgok = Value
        End Set
    End Property

    Public Property sAlapKSzolgok() As String
        Get
            sAlapKSzolgok = msAlapKSzolgok
        End Get
        Set(ByVal Value As String)
            msAlapKSzolgok = Value
        End Set
    End Property

    Public Property sSzolgId() As String
        Get
            sSzolgId = msSzolgId
        End Get
        Set(ByVal Value As String)
            msSzolgId = Value
        End Set
    End Property

    Public Property sNev() As String
        Get
            sNev = msNev
        End Get
        Set(ByVal Value As String)
            msNev = Value
        End Set
    End Property

    Public Property sKezbSzolgId() As String
        Get
            sKezbSzolgId = msKezbSzolgId
        End Get
        Set(ByVal Value As String)
            msKezbSzolgId = Value
        End Set
    End Property

    Public Property iKezelesiMod() As Short
        Get
            iKezelesiMod = miKezelesiMod
        End Get
        Set(ByVal Value As Short)
            miKezelesiMod = Value
        End Set
    End Property

    Public Property sErtelmezettRelacio() As String
        Get
            sErtelmezettRelacio = msErtelmezettRelacio
        End Get
        Set(ByVal Value As String)
            msErtelmezettRelacio = Value
        End Set
    End Property

    Public Property bEloreBerMentesitheto() As Boolean
        Get
            bEloreBerMentesitheto = mbEloreBermentesitheto
        End Get
        Set(ByVal Value As Boolean)
            mbEloreBermentesitheto = Value
        End Set
    End Property

    Public Property sRovidNev() As String
        Get
            sRovidNev = msRovidNev
        End Get
        Set(ByVal Value As String)
            msRovidNev = Value
        End Set
    End Property

    Public Sub New()
        ' Only the short name is initialised here, so sRovidNev reads as an empty string before it
        ' is set, while the other string properties read as Nothing.
        msRovidNev = ""
    End Sub

    ''' <summary>
    ''' Returns the value of parameter sNev for this service. The fast path reads the entry keyed
    ''' "#" &amp; msSzolgId &amp; "##" &amp; sNev, so service "S1" and name "P" give the key
    ''' "#S1##P".
    ''' </summary>
    Public Function GetParam(ByVal sNev As String) As String
        Dim xSzP As ClsStr1.sclsSzolgParam
        On Error Resume Next
        GetParam = CType(ClsStr1.POB.clsPOBGlobal.gsocolSzolgParam.Item("#" & msSzolgId & "##" & sNev), ClsStr1.sclsSzolgParam).sParErtek
        ' Any failure of the keyed read, including a missing key or a failed cast, lands here. The
        ' error is cleared before switching to the handler, so the scan that follows starts clean.
        If Err.Number Then
            Err.Clear()
            On Error GoTo hnd
            For Each xSzP In ClsStr1.POB.clsPOBGlobal.gsocolSzolgParam.Values()
                ' Returns the first parameter whose service passes clsPBFGlobal.gInCsoport against
                ' this service and whose name matches exactly.
                If (clsPBFGlobal.gInCsoport(xSzP.sSzolgId, msSzolgId)) And (xSzP.sParNev = sNev) Then
                    GetParam = xSzP.sParErtek
                    Exit Function
                End If
            Next
            ' Reached only when nothing matched. Because On Error GoTo hnd is active, this
            ' exception goes to hnd and is re-raised with the class name and ".GetParam }"
            ' prefixed to its description.
            Throw New Exception(String.Format(clsResManager.GetString(1), sNev, msSzolgId))
            Exit Function
hnd:
            Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".GetParam }" & Err.Description)
        End If
    End Function

End Class
End Namespace
