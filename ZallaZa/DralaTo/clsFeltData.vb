Namespace DralaTo
''' <summary>
''' The limits and options of one condition slot of the service conditions table. Slots with the
''' same code, limits and payment mode share one instance (see clsPBFGlobal, colboFeltData).
''' </summary>
Public Class clsFeltData
    Public Property dAlsoErtekhat As Decimal
    Public Property dFelsoErtekhat As Decimal
    Public Property dAlsoSulyhat As Decimal
    Public Property dFelsoSulyhat As Decimal
    Public Property sFizetesiMod As String
    Public Property sEgyseg As String
    Public Property sKedvezm As String
    Public Property sKezbIdo As String
    Public Property sVakValEll As String
    Public Property sSzalMod As String
    Public Property sSzlaTel As String
    Public Property sKezbesitesMod As String
    Public Property sExtraKezeles As String
    Public Property sBPUT0T1 As String

    Public Overrides Function ToString() As String
        Return String.Join("#", dAlsoErtekhat, dFelsoErtekhat, dAlsoSulyhat, dFelsoSulyhat, sFizetesiMod, sEgyseg, sKedvezm,
                           sKezbIdo, sVakValEll, sSzalMod, sSzlaTel, sKezbesitesMod, sExtraKezeles, sBPUT0T1)
    End Function
End Class
End Namespace
