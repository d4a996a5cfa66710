' Prices one international service and builds its item identifier. AlapdijSzamitas converts the
' weight to an integer and fills a fee-lookup record with the service id, Viszonylat and that
' weight. It passes the record to clsPBFGlobal.AlapszolgDij, which returns the fee and fills the
' fields behind ErtekHatar and SulyHatar, so those properties reflect the latest lookup.
' UpdateAzonosito builds the identifier independently of pricing.
Imports System.Reflection
Imports ClsStr1

Namespace DralaTo
Public Class clsMPLEUStandard
    Inherits clsNemzetkoziBase

    Private mdErtekHatar As Decimal
    Private mdSulyHatar As Decimal

    ReadOnly Property ErtekHatar As Decimal
        Get
            Return mdErtekHatar
        End Get
    End Property

    ReadOnly Property SulyHatar As Decimal
        Get
            Return mdSulyHatar
        End Get
    End Property

    Public Overrides Function Initialize(Optional vsSzolgId As String = "") As String
        Init(vsSzolgId, Me)
        Return ""
    End Function

    Public Overrides Function AlapdijSzamitas() As String
        Dim dDij As Decimal
        Dim iSuly As Integer = Convert.ToInt32(Suly)
        ' On success the returned message is empty; lookup failures arrive as exceptions instead.
        AlapdijSzamitas = BAlapDijszamitas(iSuly, dDij)
        IgenybevettSzolg.Alapdij = dDij
    End Function

    Private Function BAlapDijszamitas(ByRef vlSuly As Integer, ByRef vdDij As Decimal) As String
        Try
            Dim rec As sclsAlapszolgDij
            rec = New sclsAlapszolgDij()
            rec.sSzolg = IgenybevettSzolg.AlapSzolg.sSzolgId
            rec.sVszlt = Viszonylat
            rec.sSulyhatarok = CStr(vlSuly)
            clsPBFGlobal.AlapszolgDij(Me, rec, vdDij, mdErtekHatar, mdSulyHatar)

        Catch exc As Exception
            ' The message is prefixed with class and method name, and the caught exception's inner
            ' exception is passed on.
            Throw New Exception(Me.GetType.ToString & "." & MethodBase.GetCurrentMethod.Name & "} " & exc.Message & "(" & If(exc.InnerException Is Nothing, "", exc.InnerException.Message) & ")", exc.InnerException)
        End Try
        Return ""
    End Function

    Public Overrides Function FizdijSzamitas(Optional vbPortohoz As Boolean = False) As String
        Return MyBase.FizdijSzamitas(vbPortohoz)
    End Function


    Protected Friend Overrides Sub UpdateEntity()

    End Sub

    Public Overrides Function UpdateAzonosito(ByVal iSorszam As Long) As String
        Dim sAzonosito As String = ""

        ' Only this service takes its country code from the first two characters of the
        ' recipient's country id.
        If AlapSzolg.sSzolgId = "A_125_HAR" Then
            sAzonosito = "JJH30AAAAA" & Left(GetCimzett.Orszag.sOrszId, 2)
        Else
            sAzonosito = "JJH30AAAAAHU"
        End If

        ' The serial is zero-padded to seven digits, e.g. 42 becomes "0000042"; longer serials are
        ' kept whole.
        sAzonosito &= iSorszam.ToString.PadLeft(7, "0"c)
        ' The check character is computed over prefix plus serial.
        sAzonosito &= clsPBFGlobal.GetCdvForTalvotor(sAzonosito)

        msAzonosito = sAzonosito

        Return msAzonosito
    End Function

End Class
End Namespace
