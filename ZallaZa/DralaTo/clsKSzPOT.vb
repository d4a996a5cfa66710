' Models an extra service whose fee is a unit fee multiplied by a quantity. The constructor sets
' the quantity to 1. SetMennyiseg changes it, and Mennyiseg reads it back. DijSzamitas builds a
' fee request from the extra service and the base service's tariff factors, asks
' clsPBFGlobal.KulonszolgDij for the unit fee, and stores the product in the inherited Dij.
Imports Cimiratkitolto.DataRepository
Imports Cimiratkitolto.Model
Imports ClsStr1
Imports ZallaZa.CommonLib


Namespace DralaTo
    Public Class clsKSzPOT
        Inherits clsIgKulonSzolg

        Private Const csKSzPOT As String = "KSzPOT"
        Private Const csMennyiseg As String = "Mennyiseg"
        Private Const csParent As String = "Parent"


        Private mlMennyiseg As Integer
        Private mdSulyHatar As Decimal = 0@

        Public ReadOnly Property SulyHatar() As Decimal
            Get
                SulyHatar = mdSulyHatar
            End Get
        End Property

        Public ReadOnly Property Mennyiseg() As Integer
            Get
                Mennyiseg = mlMennyiseg
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string on success. A negative value returns a message and keeps the
        ''' previous quantity, so zero is accepted and later yields a zero fee.
        ''' </summary>
        Public Function SetMennyiseg(ByVal vlMennyiseg As Integer) As String
            If vlMennyiseg < 0 Then
                SetMennyiseg = "A mennyiség nem lehet negatív szám!"
            Else
                mlMennyiseg = vlMennyiseg
                SetMennyiseg = ""
            End If

        End Function

        Public Overrides Function DijSzamitas() As Boolean
            On Error GoTo DijSzamHiba

            Dim lsrSzolgReq As sclsKulonszolgDij = New sclsKulonszolgDij

            lsrSzolgReq.sSzolg = KulonSzolg.sKSzolgId
            lsrSzolgReq.sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
            lsrSzolgReq.sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
            lsrSzolgReq.sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

            Dim liDij As Decimal

            Call clsPBFGlobal.KulonszolgDij(Me, lsrSzolgReq, liDij, 0, 0, 0)

            ' Example: a unit fee of 150 with quantity 3 gives Dij = 450.
            Dij = liDij * mlMennyiseg

            Return True

DijSzamHiba:
            With Err()
                ' Re-raises any runtime error with its original number and source, prefixing the
                ' class and method name to the description.
                Call .Raise(.Number, .Source, TypeName(Me) & ".DijSzamitas } " & .Description)
            End With
        End Function

        Public Sub New()
            mlMennyiseg = 1
        End Sub

    End Class
End Namespace
