' Models two kinds of special service attached to an item, and works out each one's fee by filling
' an sclsKulonszolgDij lookup and passing it to clsPBFGlobal.KulonszolgDij. clsKSzHUL keeps a
' code, and accepts it only if a matching sclsHulladek record can be retrieved. clsKSzIda offers
' the time windows allowed for the recipient's postcode. SetIdoAblak must run before DijSzamitas,
' because the chosen window's hour count is what selects the fee band.
Imports ClsStr1
Imports ClsStr1.POB

Namespace DralaTo

Public Class clsKSzHUL
    Inherits clsIgKulonSzolg
    Private Const csKSzHUL As String = "KSzHUL"
    Private Const csEWCKod = "EWCKod"
    Private Const csParent = "Parent"

    Private mdSulyHatar As Decimal = 0D
    Private msEWCKod As String

    Public ReadOnly Property SulyHatar As Decimal
        Get
            Return mdSulyHatar
        End Get
    End Property
    Public ReadOnly Property sEWCKod As String
        Get
            Return msEWCKod
        End Get
    End Property
    ''' <summary>
    ''' Returns an empty string on success. Otherwise it returns the resource 131 message formatted
    ''' with the code, and the previously stored code is kept.
    ''' </summary>
    Public Function SetEWCKod(ByVal sEWCKod As String) As String
        Dim oHulladek As New sclsHulladek With {.sEWCKod = sEWCKod}
        If oHulladek.Retrieve(True) Then
            msEWCKod = sEWCKod
            Return ""
        End If
        Return String.Format(clsResManager.GetString(131), sEWCKod)
    End Function

    '20181011
    Public Overrides Function DijSzamitas() As Boolean
        Try
            Dim Dij As Decimal
            ' The lookup is keyed by service id, service group, the relation and viszonylat
            ' factors, and the quantity used for the bulk discount.
            Dim odt As New sclsKulonszolgDij With {.sSzolg = KulonSzolg.sKSzolgId, .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod,
            .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat),
            .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio),
             .sMenny = TomegesKszKedvezmenyDarab}
            DijSzamitas = clsPBFGlobal.KulonszolgDij(Me, odt, Dij, 0D, 0D, 0L)
            ' A failed lookup zeroes the fee rather than failing the call, so the method returns
            ' True either way unless an exception occurs.
            If DijSzamitas Then
                Me.Dij = Dij
            Else
                Me.Dij = 0
            End If
            DijSzamitas = True
        Catch HK As Exception
            ' Rethrows with the type and method name prefixed and the inner message appended,
            ' passing HK.InnerException as the new inner exception.
            Throw New Exception(Me.GetType.ToString & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "} " & _
            HK.Message & "(" & If(HK.InnerException Is Nothing, "", HK.InnerException.Message) & ")", HK.InnerException)
        End Try
    End Function
End Class

Public Class clsKSzIda
    Inherits clsIgKulonSzolg

    Private Const csParent = "Parent"
    Public ReadOnly Property IdoAblak As String
        Get
            Return msIdoAblak
        End Get
    End Property

    Private msIdoAblak As String
    Private msOraszam As String

    Public Overrides Function DijSzamitas() As Boolean
        On Error GoTo ErrorHandler
        DijSzamitas = True

        Dim Dij As Decimal
        Dim odt As New sclsKulonszolgDij With {.sSzolgCsopKod = KulonSzolg.sSzolgCsopKod, .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio),
                .sSzolg = KulonSzolg.sKSzolgId, .sOsszeghatarok = msOraszam}
        DijSzamitas = clsPBFGlobal.KulonszolgDij(Me, odt, Dij, 0D, 0D, 0L)
        ' Dij is stored whatever the lookup returned.
        Me.Dij = Dij
        Exit Function
ErrorHandler:
        ' Any runtime error is re-raised with its original number, with the type name prefixed to
        ' its description.
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DijSzamitas } " & Err.Description)
    End Function

    ''' <summary>
    ''' '20181009.
    ''' </summary>
    Friend Shared Function ValaszthatoIdoablakok(ByVal oIrszam As sclsIranyitoszam) As List(Of sclsIdoablak)
        ValaszthatoIdoablakok = New List(Of sclsIdoablak)
        If oIrszam IsNot Nothing Then
            ' A window is kept when its sSoronKKezb is an element of the set built from the
            ' postcode's sSoronKKezb.
            Dim oh As New ZallaZa.CommonLib.clsHalmaz(oIrszam.sSoronKKezb)
            For Each oIdoablak As sclsIdoablak In POB.clsPOBGlobal.gsocolIdoablak.Values
                If oh.Eleme_e(oIdoablak.sSoronKKezb) Then
                    ValaszthatoIdoablakok.Add(oIdoablak)
                End If
            Next
        End If
        ' Sorts by the text before the first "-" parsed as a date. For example "08:00-12:00" sorts
        ' by 08:00. An interval that cannot be parsed makes CDate throw.
        ValaszthatoIdoablakok.Sort(Function(x As sclsIdoablak, y As sclsIdoablak) CDate(x.sIntervallum.Split("-"c)(0)).CompareTo(CDate(y.sIntervallum.Split("-"c)(0))))
    End Function
    Private Function ValaszthatoIdoablakok() As List(Of sclsIdoablak)
        ' Only clsDALVORIXBase items with a recipient postcode get windows. For anything else the list
        ' is empty, so SetIdoAblak rejects every value.
        If TypeOf IgSzolg Is clsDALVORIXBase Then
            With DirectCast(IgSzolg, clsDALVORIXBase)
                If .GetCimzett.Iranyitoszam IsNot Nothing Then
                    Return ValaszthatoIdoablakok(.GetCimzett.Iranyitoszam)
                End If
            End With
        End If
        Return New List(Of sclsIdoablak)
    End Function
    Public Function SetIdoAblak(ByVal Value As String) As String
        ' Matching is by exact string equality with sIntervallum.
        For Each oIA As sclsIdoablak In ValaszthatoIdoablakok()
            If oIA.sIntervallum = Value Then
                msIdoAblak = Value
                msOraszam = oIA.sOraszam
                Return ""
            End If
        Next
        ' With no match both fields are cleared, so a later DijSzamitas runs without an hour
        ' count, and the resource 26 message is returned.
        msIdoAblak = ""
        msOraszam = ""
        Return clsResManager.GetString(26)
    End Function
    ''' <summary>
    ''' '20181220-as összevonás tetelesidoablak
    ''' </summary>
    Public Overrides ReadOnly Property KezelesiMod As Short
        Get
            Try
                ' The "TetelesIdoAblak" parameter is read as a comma-separated set. A chosen
                ' window listed there gets handling mode 3.
                Dim oHTI As New ZallaZa.CommonLib.clsHalmaz(KulonSzolg.GetParam("TetelesIdoAblak"), ","c, False)
                If oHTI.Eleme_e(IdoAblak) Then
                    Return 3
                Else
                    Return MyBase.KezelesiMod
                End If
            Catch
                ' Any failure while reading or testing the parameter falls back to the base
                ' handling mode.
                Return MyBase.KezelesiMod
            End Try
        End Get
    End Property

End Class
End Namespace
