' Pairs four key strings (msSzolg, msSzolgCsopKod, msRelacio, msOrszag), set by the constructor
' and writable later, with a clsFeltData object that carries the rest of the record. Every
' property from sKedvezm downward only forwards to that object. oFeltData must therefore be
' assigned before any of them is read or written, otherwise the access fails with a
' NullReferenceException. ToString joins the key strings and the data's own text into one string.
Option Strict Off
Option Explicit On
Imports Cimiratkitolto.Model

Namespace DralaTo
Public Class clsSzolgFeltetel
    'A feltételrendszer 1-1 rekordja
    'Akkor kerül bele egy kulcshoz egyegy előfordulása, ha azt a szolgáltatások feltételrendszerében egy úgynevezett feltételrekord alapján lehet azonosítani
    'A feltétel értéke pedig a kulcsváltozói eredményéhez rendelten után
    'Aztán a kulccsal és az érték tulajdonsága visszaadható.
    Private msSzolg As String

    Private msSzolgCsopKod As String

    Private msRelacio As String

    Private msOrszag As String

    Private moFeltData As clsFeltData

    ''' <summary>
    ''' Writes the four key strings with no separator between them, then "##", then the text of
    ''' moFeltData, which is left empty when moFeltData is Nothing. String.Format also renders a
    ''' Nothing key as empty. For example, keys "A", "B", "C", "HU" with no data give "ABCHU##".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sFeltDataS As String = ""
        If Not (moFeltData Is Nothing) Then
            sFeltDataS = moFeltData.ToString
        End If
        Return String.Format("{0}{1}{2}{3}##{4}", msSzolg, msSzolgCsopKod, msRelacio, msOrszag, sFeltDataS)
    End Function

    Public Property oFeltData As clsFeltData
        Get
            oFeltData = moFeltData
        End Get
        Set(ByVal value As clsFeltData)
            moFeltData = value
        End Set
    End Property

    Public Property sSzolg As String
        Get
            sSzolg = msSzolg
        End Get
        Set(ByVal value As String)
            msSzolg = value
        End Set
    End Property

    Property sSzolgCsopKod() As String
        Get
            sSzolgCsopKod = msSzolgCsopKod
        End Get
        Set(ByVal value As String)
            msSzolgCsopKod = value
        End Set
    End Property

    Public Property sRelacio As String
        Get
            'Bejövő
            'Kimenő
            sRelacio = msRelacio
        End Get
        Set(ByVal value As String)
            msRelacio = value
        End Set
    End Property

    Public Property sOrszag As String
        Get
            'SK, HU, RO, ...
            sOrszag = msOrszag
        End Get
        Set(ByVal value As String)
            msOrszag = value
        End Set
    End Property

    Public Property sKedvezm As String
        Get
            sKedvezm = moFeltData.sKedvezm
        End Get
        Set(ByVal value As String)
            moFeltData.sKedvezm = value
        End Set
    End Property

    Public Property sSzalMod As String
        Get
            sSzalMod = moFeltData.sSzalMod
        End Get
        Set(ByVal value As String)
            moFeltData.sSzalMod = value
        End Set
    End Property

    Public Property sVakValEll As String
        Get
            sVakValEll = moFeltData.sVakValEll
        End Get
        Set(ByVal value As String)
            moFeltData.sVakValEll = value
        End Set
    End Property

    Public Property sSzlaTel As String
        Get
            sSzlaTel = moFeltData.sSzlaTel
        End Get
        Set(ByVal value As String)
            moFeltData.sSzlaTel = value
        End Set
    End Property

    Public Property sKezbIdo As String
        Get
            sKezbIdo = moFeltData.sKezbIdo
        End Get
        Set(ByVal value As String)
            moFeltData.sKezbIdo = value
        End Set
    End Property

    Public Property sEgyseg As String
        Get
            sEgyseg = moFeltData.sEgyseg
        End Get
        Set(ByVal value As String)
            moFeltData.sEgyseg = value
        End Set
    End Property

    ''' <summary>
    ''' clsTree.CheckL treats a bound of 0 as open on that side. With dAlsoErtekhat 0 and
    ''' dFelsoErtekhat 500, any value up to 500 passes, and with both set to 0 every value passes.
    ''' </summary>
    Public Property dAlsoErtekhat As Decimal
        Get
            dAlsoErtekhat = moFeltData.dAlsoErtekhat
        End Get
        Set(ByVal value As Decimal)
            moFeltData.dAlsoErtekhat = value
        End Set
    End Property

    Public Property dFelsoErtekhat As Decimal
        Get
            dFelsoErtekhat = moFeltData.dFelsoErtekhat
        End Get
        Set(ByVal value As Decimal)
            moFeltData.dFelsoErtekhat = value
        End Set
    End Property

    ''' <summary>
    ''' Weight bounds follow the same rule in CheckL, where a 0 side is open. For example,
    ''' dAlsoSulyhat 100 with dFelsoSulyhat 0 accepts any weight from 100 upward.
    ''' </summary>
    Public Property dAlsoSulyhat As Decimal
        Get
            dAlsoSulyhat = moFeltData.dAlsoSulyhat

        End Get
        Set(ByVal value As Decimal)
            moFeltData.dAlsoSulyhat = value
        End Set
    End Property

    Public Property dFelsoSulyhat As Decimal
        Get
            dFelsoSulyhat = moFeltData.dFelsoSulyhat
        End Get
        Set(ByVal value As Decimal)
            moFeltData.dFelsoSulyhat = value
        End Set
    End Property

    ''' <summary>
    ''' CheckL accepts a record whose sFizetesiMod is empty or contains the requested mode as a
    ''' substring. During that check it writes an empty string through this property in place of
    ''' Nothing. The test is skipped when the requested mode is "" or "0".
    ''' </summary>
    Public Property sFizetesiMod As String
        Get
            sFizetesiMod = moFeltData.sFizetesiMod
        End Get
        Set(ByVal value As String)
            moFeltData.sFizetesiMod = value
        End Set
    End Property

    Public Property sKezbesitesMod As String
        Get
            sKezbesitesMod = moFeltData.sKezbesitesMod
        End Get
        Set(ByVal value As String)
            moFeltData.sKezbesitesMod = value
        End Set
    End Property

    Public Property sExtraKezeles As String
        Get
            sExtraKezeles = moFeltData.sExtraKezeles
        End Get
        Set(ByVal value As String)
            moFeltData.sExtraKezeles = value
        End Set
    End Property

    Public Property sBPUT0T1 As String
        Get
            sBPUT0T1 = moFeltData.sBPUT0T1
        End Get
        Set(ByVal value As String)
            moFeltData.sBPUT0T1 = value
        End Set
    End Property

    ''' <summary>
    ''' The arguments are declared ByRef but are only read and copied into the fields. moFeltData is
    ''' not created here, so it stays Nothing until oFeltData is set.
    ''' </summary>
    Public Sub New(ByRef xsSzolg As String, ByRef xsSzolgCsop As String, ByRef xsRelacio As String, ByRef xsOrszag As String)
        msSzolg = xsSzolg
        msSzolgCsopKod = xsSzolgCsop
        msRelacio = xsRelacio
        msOrszag = xsOrszag
    End Sub
End Class
End Namespace
