' Declares members that implementers answer for a clsDALVORIXBase supplied on each call, returning
' Decimal, Long, Boolean, String or object results. Five members take no argument, and
' SzallitmanySorszam is the only one that can be written.
Namespace DralaTo
''' <summary>
''' The parameterised ReadOnly properties need their clsDALVORIXBase argument at every read. Callers in
''' C# see them as get_ methods.
''' </summary>
Public Interface IMPLSzallitmany

    Function isVezer(ByVal xoBase As clsDALVORIXBase) As Boolean
    Function getVezer(ByVal xoBase As clsDALVORIXBase) As clsDALVORIXBase
    ReadOnly Property dSzallitmanySuly(ByVal xoBase As clsDALVORIXBase) As Decimal
    ReadOnly Property dSzallitmanyDij(ByVal xoBase As clsDALVORIXBase) As Decimal
    ReadOnly Property bDarabDij(ByVal xoBase As clsDALVORIXBase) As Boolean
    ReadOnly Property bDarabDijParameterAlapjan() As Boolean
    ReadOnly Property dSzallitmanyDarab(ByVal xoBase As clsDALVORIXBase) As Long
    ReadOnly Property dSzallitmanyDarab_UVSZ(ByVal xoBase As clsDALVORIXBase) As Long
    Function VezerVagyokCsakRaklaposVanRajtamKivul(ByVal xoBase As clsDALVORIXBase) As Boolean
    ReadOnly Property UVFizmod() As String
    Function CimiratNyomtatasSzukseges() As Boolean
    ReadOnly Property oCimadat() As clsSzallitmanyCimadat
    Property SzallitmanySorszam() As Integer
    ''' <summary>
    ''' These three take a second clsDALVORIXBase next to the first, so callers must supply both on
    ''' every read.
    ''' </summary>
    ReadOnly Property dSzallitasiDij(ByVal xoBase As clsDALVORIXBase, ByVal xoNewBase As ZallaZa.DralaTo.clsDALVORIXBase) As Decimal
    ReadOnly Property dSzallitmanyOsszEUtDij(ByVal xoBase As clsDALVORIXBase, ByVal xoNewBase As ZallaZa.DralaTo.clsDALVORIXBase) As Decimal
    ReadOnly Property iOsszesitettRaklapDarabszam(ByVal xoBase As clsDALVORIXBase, ByVal xoNewBase As clsDALVORIXBase) As Long
End Interface
End Namespace
