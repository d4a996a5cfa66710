' Defines reference-data record types for postal lookups, each with a key property and a GetKey
' that builds a lookup string from one or more fields. Most have a Retrieve method that looks up
' "#" + GetKey in a matching global collection from clsPOBGlobal and copies the cached entry's
' non-key fields onto the calling instance. The caller must set the key fields first, because the
' lookup depends on them. On a miss, Retrieve throws unless bSilent is True, in which case it
' returns False. sclsLepcsosDij has no Retrieve and offers a shallow GetCopy instead.
Imports ClsStr1.POB.clsPOBGlobal
Imports System.ComponentModel.DataAnnotations


Public Class sclsIranyitoszam
    Inherits sclsBase

#Region "Properties"

    ''' <summary>
    ''' Only this field forms the lookup key, so it must be set before Retrieve is called; Retrieve
    ''' never overwrites it.
    ''' </summary>
    <Key()> Public Property sIrsz() As String
    Public Property sJelleg() As String
    Public Property sHelyseg() As String
    Public Property sKezbPh() As String
    Public Property sCsomKezbPh() As String
    Public Property sTaviratKezbPh() As String
    Public Property sFaxKezbPh() As String
    Public Property sUtalvanyKezbPh() As String
    Public Property sEMSKezbPh() As String
    Public Property sExpLevKezbPh() As String
    Public Property sExpCsomKezbPh() As String
    Public Property bHazKezb As Boolean
    Public Property sRovCelPh As String
    Public Property sEKPCelPh As String
    Public Property sEKPAdatrPh As String
    Public Property sSoronKKezb() As String

#End Region

    Public Sub New()
    End Sub

    Public Function GetKey() As String
        Return sIrsz
    End Function

    ''' <summary>
    ''' On a hit, copies every non-key property, including bHazKezb, from the cached entry and
    ''' returns True. On a miss with bSilent False, it throws; with bSilent True, it returns False
    ''' and leaves all properties unchanged.
    ''' </summary>
    Public Function Retrieve(ByVal bSilent As Boolean) As Boolean

        ' Entries must be stored under the same "#"-prefixed form of the key, or this check fails
        ' even when the code exists.
        If gsocolIranyitoszamok.Contains("#" + GetKey) Then
            Dim TempObj As sclsIranyitoszam = gsocolIranyitoszamok.Item("#" + GetKey)
            sJelleg = TempObj.sJelleg
            sHelyseg = TempObj.sHelyseg
            sKezbPh = TempObj.sKezbPh
            sCsomKezbPh = TempObj.sCsomKezbPh
            sTaviratKezbPh = TempObj.sTaviratKezbPh
            sFaxKezbPh = TempObj.sFaxKezbPh
            sUtalvanyKezbPh = TempObj.sUtalvanyKezbPh
            sEMSKezbPh = TempObj.sEMSKezbPh
            sExpLevKezbPh = TempObj.sExpLevKezbPh
            sExpCsomKezbPh = TempObj.sExpCsomKezbPh
            bHazKezb = TempObj.bHazKezb
            sRovCelPh = TempObj.sRovCelPh
            sEKPCelPh = TempObj.sEKPCelPh
            sEKPAdatrPh = TempObj.sEKPAdatrPh
            sSoronKKezb = TempObj.sSoronKKezb
            Retrieve = True
        Else
            ' A silent miss lets callers test whether a code exists without handling an exception.
            If Not bSilent Then
                Throw New Exception("sclsIranyitoszam retrieve failed.")
            End If
            Retrieve = False
        End If
    End Function
End Class

Public Class sclsKorzetSzam
    Inherits sclsBase

#Region "Properties"

    <Key()> Public Property sKorzet() As String
    Public Property lHossz() As Integer

#End Region

    Public Sub New()

    End Sub

    Public Function GetKey() As String
        Return sKorzet
    End Function

    ''' <summary>
    ''' Same pattern as sclsIranyitoszam.Retrieve, but lHossz is the only value copied from the
    ''' cached entry.
    ''' </summary>
    Public Function Retrieve(ByVal bSilent As Boolean) As Boolean

        If gsocolKorzetszamok.Contains("#" + GetKey) Then
            Dim TempObj As sclsKorzetSzam = gsocolKorzetszamok.Item("#" + GetKey)
            lHossz = TempObj.lHossz
            Retrieve = True
        Else
            If Not bSilent Then
                Throw New Exception("sclsKorzetszam retrieve failed.")
            End If
            Retrieve = False
        End If
    End Function
End Class

Public Class sclsTipusXSzolg
    Inherits sclsBase

#Region "Properties"

    ''' <summary>
    ''' Id carries the Key attribute, but GetKey does not use it; lookups rely only on the three
    ''' fields combined below.
    ''' </summary>
    <Key()> Public Property Id() As Long
    Public Property sKuldTipus() As String
    Public Property iHossz() As Integer
    Public Property sOrszKod() As String
    Public Property bCsakKezb As Boolean
    Public Property sSzolg As String
    Public Property iKezelesiMod As Integer
    Public Property sPTermek As String
    Public Property sErtRelacio As String
    Public Property sSzolgViszony As String
    Public Property sAlapertKSz As String
    Public Property sKotKSz As String
    Public Property sErtPosta As String
    Public Property sNev As String
    Public Property sEgysRakTip As String
    Public Property sFormat As String
    Public Property sMVKO As String
    Public Property sFormatOld As String
    Public Property bAlapszValaszt As Boolean
    Public Property sValKSz As String

#End Region

    Public Sub New()

    End Sub

    Public Function GetKey() As String
        ' Joins three fields with "#": sKuldTipus "A", iHossz 5 and sOrszKod "HU" give "A#5#HU".
        ' Retrieve then searches for "#A#5#HU". An unset iHossz formats as "0", not as an empty
        ' part.
        Return String.Format("{0}#{1}#{2}", Me.sKuldTipus, Me.iHossz, Me.sOrszKod)
    End Function

    Public Function Retrieve(ByVal bSilent As Boolean) As Boolean

        ' The three key fields and Id are not copied, so the instance keeps the values the caller
        ' set; the remaining sixteen properties come from the cached entry.
        If gsocolTipusXSzolg.Contains("#" + GetKey) Then
            Dim TempObj As sclsTipusXSzolg = gsocolTipusXSzolg.Item("#" + GetKey)
            bCsakKezb = TempObj.bCsakKezb
            sSzolg = TempObj.sSzolg
            iKezelesiMod = TempObj.iKezelesiMod
            sPTermek = TempObj.sPTermek
            sErtRelacio = TempObj.sErtRelacio
            sSzolgViszony = TempObj.sSzolgViszony
            sAlapertKSz = TempObj.sAlapertKSz
            sKotKSz = TempObj.sKotKSz
            sErtPosta = TempObj.sErtPosta
            sNev = TempObj.sNev
            sEgysRakTip = TempObj.sEgysRakTip
            sFormat = TempObj.sFormat
            sMVKO = TempObj.sMVKO
            sFormatOld = TempObj.sFormatOld
            bAlapszValaszt = TempObj.bAlapszValaszt
            sValKSz = TempObj.sValKSz
            Retrieve = True
        Else
            If Not bSilent Then
                Throw New Exception("sclsTipusXSzolg retrieve failed.")
            End If
            Retrieve = False
        End If
    End Function
End Class

Public Class sclsBOFelsorolasok
    Inherits sclsBase

#Region "Properties"

    <Key()> Public Property Id() As Long
    Public Property sLista() As String
    Public Property sKod() As String
    Public Property sNev() As String
    Public Property sRovNev() As String
    Public Property sParam() As String

#End Region

    Public Sub New()

    End Sub

    Public Function GetKey() As String
        ' Joins list and code, so sLista "L1" and sKod "K" give "L1#K". The same sKod under a
        ' different list is a separate entry.
        Return String.Format("{0}#{1}", Me.sLista, Me.sKod)
    End Function

    Public Function Retrieve(ByVal bSilent As Boolean) As Boolean

        If gsocolBOFelsorolasok.Contains("#" + GetKey) Then
            ' Uses the collection's default indexer, which performs the same lookup as Item in the
            ' other classes.
            Dim TempObj As sclsBOFelsorolasok = gsocolBOFelsorolasok("#" + GetKey)
            sNev = TempObj.sNev
            sParam = TempObj.sParam
            ' Only sNev, sParam and sRovNev are refreshed; Id is left as the caller set it.
            sRovNev = TempObj.sRovNev
            Retrieve = True
        Else
            If Not bSilent Then
                Throw New Exception("sclsBOFelsorolasok retrieve failed.")
            End If
            Retrieve = False
        End If
    End Function
End Class

Public Class sclsLepcsosDij
    Inherits sclsBase

#Region "Properties"
    <Key()> Public Property Id() As Long
    Public Property TorzsadatVerzioId() As Long
    Public Property sSzolg() As String
    Public Property sRelacio() As String
    Public Property sBizTipus() As String
    Public Property sKedv() As String
    Public Property sSzolgCsopKod() As String
    Public Property sVszlt() As String
    Public Property sElsobbsegi() As String
    Public Property sKezbHely() As String
    Public Property sKezbIdo() As String
    Public Property sDijTipus() As String
    Public Property dKezdoertek() As Decimal
    Public Property dLepcso() As Decimal
    Public Property dAlap() As Decimal
    Public Property dLepcsoDij() As Decimal
    Public Property dMinimum() As Decimal
    Public Property dMaximum() As Decimal
    Public Property sSAPCikkA() As String
    Public Property sSAPCikkL() As String
    Public Property sMegallFuggo() As String
    Public Property bMELepcsoDij As Boolean

    ''' <summary>
    ''' Joins ten descriptive fields in a fixed order, with "#" between each; the amounts, SAP
    ''' fields and both Id values are excluded. Reordering the arguments would change every key
    ''' produced, so any code that stores or compares these keys would no longer match.
    ''' </summary>
    Public Function GetKey() As String
        Return String.Format("{0}#{1}#{2}#{3}#{4}#{5}#{6}#{7}#{8}#{9}", _
                             Me.sSzolg, Me.sRelacio, Me.sBizTipus, Me.sKedv, Me.sSzolgCsopKod, _
                             Me.sVszlt, Me.sElsobbsegi, Me.sKezbHely, Me.sKezbIdo, Me.sDijTipus)
    End Function
#End Region

    ''' <summary>
    ''' MemberwiseClone copies every property value. All properties are strings, Decimals, Longs or
    ''' Booleans, so changing a property on the copy does not alter the original.
    ''' </summary>
    Public Function GetCopy() As sclsLepcsosDij
        Return DirectCast(Me.MemberwiseClone, sclsLepcsosDij)
    End Function

    Public Sub New()

    End Sub
End Class

Public Class sclsIdoablak
    Inherits sclsBase

#Region "Properties"

    <Key()> Public Property Id() As Long
    Public Property TorzsadatVerzioId() As Long
    Public Property sIntervallum As String
    Public Property sOraszam As String
    Public Property sSoronKKezb As String

    Public Function GetKey() As String
        ' A key from sIntervallum "X" and sSoronKKezb "Y" is "X#Y"; Retrieve looks up "#X#Y" and
        ' copies only sOraszam.
        Return String.Format("{0}#{1}", Me.sIntervallum, Me.sSoronKKezb)
    End Function

    Public Function Retrieve(ByVal bSilent As Boolean) As Boolean

        If gsocolIdoablak.Contains("#" + GetKey) Then
            Dim TempObj As sclsIdoablak = gsocolIdoablak.Item("#" + GetKey)

            sOraszam = TempObj.sOraszam

            Retrieve = True
        Else
            If Not bSilent Then
                Throw New Exception("sclsIdoablak retrieve failed.")
            End If
            Retrieve = False
        End If
    End Function
#End Region

    Public Sub New()

    End Sub

End Class
