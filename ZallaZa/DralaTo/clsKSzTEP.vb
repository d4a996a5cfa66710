' Computes the fee of an extra service that is priced only for three service group codes; any
' other group gets a zero fee. The constructor loads, from a service parameter, the set of base
' services that need a document type in the tariff request. DijSzamitas adds sBizTipus to the
' request only when the current base service belongs to that set.
Imports Cimiratkitolto.DataRepository
Imports Cimiratkitolto.Model
Imports ClsStr1
Imports ZallaZa.CommonLib


Namespace DralaTo
    Public Class clsKSzTEP
        Inherits clsIgKulonSzolg

        Private Const csKSzTEP As String = "KSzTEP"
        Private Const csDijTipus As String = "DijTipus"
        Private Const csParent As String = "Parent"

        Private msBizTipus As String = "DB_LF"

        Private mhLimitAlapSz As New clsHalmaz
        'Alapszolgáltatások halmaza, amelyekhez tartozik kedvezmény

        Public Property sBizTipus() As String
            Get
                sBizTipus = msBizTipus
            End Get
            Set(ByVal Value As String)
                msBizTipus = Value
            End Set
        End Property

        Public Overrides Function DijSzamitas() As Boolean

            On Error GoTo DijSzamHiba

            Dim lsrSzolgReq As sclsKulonszolgDij = New sclsKulonszolgDij

            ' For base services outside the set, the request's document type is not assigned, so
            ' the lookup runs without one.
            If mhLimitAlapSz.Eleme_e(IgSzolg.AlapSzolg.sSzolgId) Then
                lsrSzolgReq.sBizTipus = msBizTipus
            End If

            Dim liDij As Decimal

            Select Case KulonSzolg.sSzolgCsopKod

                Case "A_176_NET", "A_176_NKP", "A_175_UZL"

                    lsrSzolgReq.sSzolg = KulonSzolg.sKSzolgId
                    lsrSzolgReq.sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    lsrSzolgReq.sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                    lsrSzolgReq.sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

                    ' A failed lookup gives a zero fee instead of an error, and DijSzamitas still
                    ' returns True.
                    If Not clsPBFGlobal.KulonszolgDij(Me, lsrSzolgReq, liDij, 0, 0, 0) Then
                        liDij = 0@
                    End If
                    lsrSzolgReq = Nothing

                Case Else

                    liDij = 0@

            End Select

            Dij = liDij

            Return True

DijSzamHiba:
            With Err()
                Call .Raise(.Number, .Source, TypeName(Me) & ".DijSzamitas } " & .Description)
            End With
        End Function


        Public Sub New()

            ' The parameter value is passed to the set through ErtekStr; DijSzamitas then tests
            ' membership with Eleme_e.
            mhLimitAlapSz.ErtekStr = clsPBFGlobal.GetSzolgParam("K_TEP", "", "DB_limit_alapsz")   ' Módosítás: "K_AZONOS" ==> "K_TEP"

        End Sub

    End Class
End Namespace
