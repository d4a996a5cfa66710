' Holds reference data in two shapes: clsInitData carries plain lists, one per record type, and
' clsPOBGlobal keeps shared colBase caches that the records' Retrieve methods search. Those
' methods look up "#" plus their GetKey value, so each cache must be assigned and filled under
' such keys before any Retrieve runs.
Imports System.Collections.Generic

Namespace POB
''' <summary>
''' All members are public fields that stay Nothing or False until set.
''' </summary>
Public Class clsInitData

    Public listSzolgaltatas As IList(Of sclsSzolgaltatas)
    Public listAlapszolgDij As IList(Of sclsAlapszolgDij)
    Public listKulonszolgDij As IList(Of sclsKulonszolgDij)
    Public listLepcsosDij As IList(Of sclsLepcsosDij)
    Public listSzorzosDij As IList(Of sclsSzorzosDij)
    Public listSzolgFelt As IList(Of sclsSzolgFelt)
    Public listKulonSzolg As IList(Of sclsKulonSzolg)
    Public listSzolgValtozat As IList(Of sclsSzolgValtozat)
    Public listPostaiTermek As IList(Of sclsPostaiTermek)
    Public listSzolgParam As IList(Of sclsSzolgParam)
    Public listIdoablak As IList(Of sclsIdoablak)
    Public listHulladek As IList(Of sclsHulladek)
    Public listIranyitoszam As IList(Of sclsIranyitoszam)
    Public listKorzetszam As IList(Of sclsKorzetSzam)
    Public listTipusXSzolg As IList(Of sclsTipusXSzolg)
    Public listBOFelsorolasok As IList(Of sclsBOFelsorolasok)
    Public listOrszag As IList(Of sclsOrszag)
    Public listValuta As IList(Of sclsValuta)
    Public listValasztas As IList(Of sclsValasztas)
    Public sPHDijTipus As String
    Public listAFAKulcs As IList(Of sclsAFAKulcs)
    Public IsKulfoldiAdoalany As Boolean

End Class

Public Class clsPOBGlobal
	''' <summary>
	''' These start as Nothing, so a Retrieve against an unassigned cache fails with
	''' NullReferenceException.
	''' </summary>
	Public Shared gsocolIranyitoszamok As colBase
	Public Shared gsocolKorzetszamok As colBase
	Public Shared gsocolTipusXSzolg As colBase
	Public Shared gsocolBOFelsorolasok As colBase
	Public Shared gsocolSzolgParam As colBase
	Public Shared gsocolIdoablak As colBase
	Public Shared gsocolHulladek As colBase
	Public Shared gsocolOrszag As colBase
	Public Shared gsocolValuta As colBase
	Public Shared gsocolValasztas As colBase
End Class
End Namespace
