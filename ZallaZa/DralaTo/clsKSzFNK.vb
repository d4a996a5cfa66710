' Computes the fee for an extra service and stores a delivery date (dtKezbesitesNapja) and a
' weight limit (SulyHatar). SetKezbesitesNapja accepts any date and always returns an empty
' string. DijSzamitas sends the parent's fee factors and a bulk quantity to KulonszolgDij.
' SulyHatar is fixed at zero by the constructor.
Imports ClsStr1

Namespace DralaTo

    Public Class clsKSzFNK
        Inherits clsIgKulonSzolg

        Private Const csKSzFNK As String = "KSzFNK"
        Private Const csKezbesitesNapja As String = "FNKKezbesitesNapja"
        Private Const csParent As String = "Parent"

        Private mdtKezbesitesNapja As Date
        Private mdSulyHatar As Decimal
#Region "Property"
        Public ReadOnly Property SulyHatar() As Decimal
            Get
                Return mdSulyHatar
            End Get
        End Property
        Public ReadOnly Property dtKezbesitesNapja() As Date
            Get
                dtKezbesitesNapja = mdtKezbesitesNapja
            End Get
        End Property
        Public Function SetKezbesitesNapja(ByVal dtKezbNap As Date) As String
            mdtKezbesitesNapja = dtKezbNap
            SetKezbesitesNapja = ""
        End Function
#End Region

        Public Overrides Function DijSzamitas() As Boolean
            Try
                Dim udtDijTetelTmp As New sclsKulonszolgDij
                Dim lDijTmp As Decimal = Decimal.Zero
                With udtDijTetelTmp
                    .sSzolg = KulonSzolg.sKSzolgId
                    .sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
                    .sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
                    .sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)
                    .sMenny = TomegesKszKedvezmenyDarab
                    ' A fee type is supplied only when the parent service is a clsUzletiCsomag.
                    If TypeOf IgSzolg Is clsUzletiCsomag Then
                        .sDijTipus = CType(IgSzolg, clsUzletiCsomag).getDijTipusforDij
                    End If
                End With
                ' If the fee routine reports failure, Dij is set to zero, yet the method still
                ' returns True.
                DijSzamitas = clsPBFGlobal.KulonszolgDij(Me, udtDijTetelTmp, lDijTmp, 0, 0, 0)
                If DijSzamitas Then
                    Dij = lDijTmp
                Else
                    Dij = Decimal.Zero
                End If
                DijSzamitas = True
            Catch ex As Exception
                ' The new message joins the type name, method name, "} ", the error text and the
                ' inner error text in parentheses, and it passes on the caught error's inner
                ' exception.
                Throw New Exception($"{Me.GetType.ToString}.{System.Reflection.MethodBase.GetCurrentMethod().Name}{"} "}{ex.Message}({If(ex.InnerException Is Nothing, "", ex.InnerException.Message)})", ex.InnerException)
            End Try
        End Function
        Public Sub New()
            mdSulyHatar = 0
        End Sub
    End Class
End Namespace
