Imports ClsStr1

Namespace DralaTo

''' <summary>
''' Európa Plusz Postai Csomag kezelése.
''' </summary>
Partial Public Class clsEuropaPluszCsomag
	Inherits clsNemzetkoziBase

    Private mdErtekHatar As Decimal = 0
    Private mdSulyHatar As Decimal = 0  'A szolgáltatás súlyhatára - kg-ban értendő

    Public ReadOnly Property ErtekHatar() As Decimal
        Get
            Return mdErtekHatar
        End Get
    End Property

    Public ReadOnly Property SulyHatar() As Decimal
        Get
            Return mdSulyHatar
        End Get
    End Property

    Public ReadOnly Property SzallitasiMod As String
        Get
            Return SzallMod
        End Get
    End Property

    Public Overrides Function Initialize(Optional ByVal sSzolgId As String = "") As String
        Dim sResult As String = Nothing

        Init(sSzolgId, Me)
        sResult = SetSzallMod("")

        ' A non-empty result is an error message, so Initialize only returns when the result is
        ' "".
        If Not sResult = "" Then
            Throw New Exception(sResult)
        End If

        Initialize = sResult
    End Function

    Public Function SetSzallitasiMod(ByRef sSzallMod As String) As String
        SetSzallitasiMod = SetSzallMod(sSzallMod)
    End Function

    Public Overrides Function AlapdijSzamitas() As String
        '======================================================================================================
        'A küldemény BÁZIS egységárának kiszámítása. 
        'A küldemény egységára súly és felárak NÉLKÜL !!!
        '======================================================================================================
        Dim vlSuly As Integer       'Nemzetközi : a súly KILOKRÉBAN értetédo
        Dim vdAlapDij As Decimal

        ' CInt rounds half to even, so a weight of 2.5 kg is looked up as 2 and 3.5 kg as 4.
        vlSuly = CInt(Suly)
        AlapdijSzamitas = BAlapDijszamitas(vlSuly, vdAlapDij)
        IgenybevettSzolg.Alapdij = vdAlapDij

    End Function
    
    Private Function BAlapDijszamitas(ByRef vlSuly As Integer, ByRef vdDij As Decimal) As String
        Dim tCalc As clsKuldemeny

        Try
            Dim oTeljesAlapDij As New sclsAlapszolgDij

            oTeljesAlapDij.sSzolg = IgenybevettSzolg.AlapSzolg.sSzolgId
            oTeljesAlapDij.sVszlt = Viszonylat
            oTeljesAlapDij.sSulyhatarok = CStr(vlSuly) '       Válaszott súlyhatár

            tCalc = Me
            ' ErtekHatar and SulyHatar start at 0 and are set only by this call, so they read 0
            ' until the base fee has been calculated.
            Call clsPBFGlobal.AlapszolgDij(tCalc, oTeljesAlapDij, vdDij, mdErtekHatar, mdSulyHatar)
        Catch ex As Exception
            ' The message is prefixed with the type and method name, and only ex.InnerException is
            ' chained.
            Throw New Exception(Me.GetType().ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "} " & ex.Message & "(" & If(ex.InnerException Is Nothing, "", ex.InnerException.Message) & ")", ex.InnerException)
        End Try
        Return ""
    End Function


    Public Overrides Function FizdijSzamitas(Optional ByVal vbPortohoz As Boolean = False) As String
        Return MyBase.FizdijSzamitas(vbPortohoz)
    End Function

    Public Overrides Function DijTenyezo(Optional ByVal eTenyezo As clsIgenybevettSzolg.EDijTenyezo = clsIgenybevettSzolg.EDijTenyezo.dtViszonylat) As String
        On Error GoTo L0

        Select Case eTenyezo
            Case clsIgenybevettSzolg.EDijTenyezo.dtKezbHely
                Return ""

            Case clsIgenybevettSzolg.EDijTenyezo.dtMeret
                Return ""

            Case clsIgenybevettSzolg.EDijTenyezo.dtErtekHatar
                ' CStr follows the current culture, so the decimal separator depends on it.
                Return CStr(mdErtekHatar)
            Case clsIgenybevettSzolg.EDijTenyezo.dtSulyHatar
                Return CStr(mdSulyHatar)
            Case Else
                Return MyBase.DijTenyezo(eTenyezo)

        End Select

' This label is reached only on an error, because every Case returns.
L0:
        Err.Raise(Err.Number, Err.Source, "DijTenyezo } " & Err.Description)
    End Function

    Public Overrides Function SetSuly(ByRef dSuly As Decimal) As String
        Return MyBase.SetSuly(dSuly)
    End Function

    Protected Friend Overrides Sub UpdateEntity()

    End Sub

    ''' <summary>
    ''' Az utolsó küldeményazonosító sorszám ismeretében létrehozza a tételhez tartozó azonosítót. 
    ''' </summary>
    ''' <remarks>Legújabb specifikáció szerint a nemzetközi küldemény azonosítója a következőképpen áll elő:
    '''    XX123456785YY
    '''    XX: 2 karakter == szolgáltatás azonosító [CP -- Európa Plusz Postai Csomag]
    '''    Következik a 8 karakter hosszú sorszám, 
    '''    majd 1 karakter hosszú számjegy a CDV kód,
    '''    végül pedig az utolsó 2 karakter hosszú YY a feladás helye [HU : Magyarország]
    ''' </remarks>
    Public Overrides Function UpdateAzonosito(ByVal iSorszam As Long) As String
        Dim sSzolgazon As String = "CP"
        Dim sSzekvencia As String = ""  '1	2	3	4	5	6	7	8	C	HU
        ' PadLeft only pads, so a sequence number of 1234 becomes "00001234", but one with more
        ' than 8 digits is kept in full and makes the identifier longer than 13 characters.
        sSzekvencia = iSorszam.ToString().PadLeft(8, "0"c)

        ' The check digit is worked out from the padded 8-digit string, so padding must happen
        ' before this call.
        sSzekvencia &= clsPBFGlobal.GetCdvFromNemzetkoziRagszam(sSzekvencia).ToString

        ' The result is "CP", then the 8 digits, then the check digit, then "HU", for example
        ' CP00001234?HU where ? is the check digit.
        msAzonosito = $"{sSzolgazon}{sSzekvencia}{"HU"}"
        Return msAzonosito
    End Function

End Class  'clsEuropaPluszCsomag
End Namespace
