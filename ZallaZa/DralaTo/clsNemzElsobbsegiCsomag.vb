' Prices and checks one item of an international service built on clsNemzetkoziBase. Initialize
' must run first: it sets up the base and resets the delivery mode. AlapdijSzamitas then looks up
' the base fee from the rounded weight and the relation, and stores it on IgenybevettSzolg. The
' value and weight limits that go to that lookup are reported through DijTenyezo. Extra services
' are checked so that K_LEZ stays only with K_ENY, and UpdateAzonosito builds the item identifier
' from a serial number.
Imports ClsStr1
Imports Cimiratkitolto.Model

Namespace DralaTo

    Public Class clsNemzElsobbsegiCsomag
        Inherits clsNemzetkoziBase

#Region "Class variables"

        ''' <summary>
        ''' Both limits start at zero and are assigned nowhere in this class. Their only use as
        ''' arguments is the fee lookup in BAlapDijszamitas.
        ''' </summary>
        Private mdErtekHatar As Decimal = 0
        Private mdSulyHatar As Decimal = 0

#End Region

#Region "Class properties"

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

        Public ReadOnly Property SzallitasiMod() As String
            Get
                Return SzallMod
            End Get
        End Property

#End Region

        Public Overrides Function Initialize(Optional ByVal sSzolgId As String = "") As String

            Dim sResult As String = vbNullString

            ' Kialakítás #1
            Call Init(sSzolgId, Me)

            ' SzállításiMód inicializálása
            sResult = SetSzallMod("")

            ' Any non-empty result is thrown, so a normal return from Initialize always gives an
            ' empty string.
            If sResult <> "" Then
                Throw New Exception(sResult)
            End If

            Return sResult

        End Function

        Public Function SetSzallitasiMod(ByRef sSzallMod As String) As String
            Return SetSzallMod(sSzallMod)
        End Function

        Public Overrides Function AlapdijSzamitas() As String

            Dim sResult As String
            Dim dAlapdij As Decimal = 0

            ' CInt rounds the weight to the nearest whole number, with ties going to even. So 2.5
            ' becomes 2 and 3.5 becomes 4.
            sResult = BAlapDijszamitas(CInt(Suly), dAlapdij)

            IgenybevettSzolg.Alapdij = dAlapdij

            Return sResult

        End Function

        Private Function BAlapDijszamitas(ByRef vlSuly As Integer, ByRef vdDij As Decimal) As String

            Try

                ' The lookup key is the base service id, the relation and the rounded weight.
                Dim oAlapSzolgDij As New sclsAlapszolgDij

                oAlapSzolgDij.sSzolg = IgenybevettSzolg.AlapSzolg.sSzolgId
                oAlapSzolgDij.sVszlt = Viszonylat
                oAlapSzolgDij.sSulyhatarok = vlSuly

                clsPBFGlobal.AlapszolgDij(Me, oAlapSzolgDij, vdDij, mdErtekHatar, mdSulyHatar)

            Catch ex As Exception
                ' The message is built as type name, method name, "} ", the message, and then the
                ' inner message in brackets. The inner exception is passed on as the cause.
                Throw New Exception(Me.GetType().ToString() _
                                            & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "} " & ex.Message & "(" & If(ex.InnerException Is Nothing, "", ex.InnerException.Message) & ")", ex.InnerException)
            End Try

            ' An empty string means success. Failures reach the caller only as exceptions.
            Return ""

        End Function

        Public Overrides Function FizdijSzamitas(Optional ByVal vbPortohoz As Boolean = False) As String
            Return MyBase.FizdijSzamitas(vbPortohoz)
        End Function

        Public Overrides Function DijTenyezo(Optional ByVal eTenyezo As clsIgenybevettSzolg.EDijTenyezo = clsIgenybevettSzolg.EDijTenyezo.dtViszonylat) As String

            On Error GoTo Err

            ' Delivery place and size do not apply here, so they give an empty string. The two
            ' limits are Decimal values turned into strings by implicit conversion.
            Select Case eTenyezo
                Case clsIgenybevettSzolg.EDijTenyezo.dtKezbHely : Return ""
                Case clsIgenybevettSzolg.EDijTenyezo.dtMeret : Return ""
                Case clsIgenybevettSzolg.EDijTenyezo.dtErtekHatar : Return mdErtekHatar
                Case clsIgenybevettSzolg.EDijTenyezo.dtSulyHatar : Return mdSulyHatar
                Case Else : Return MyBase.DijTenyezo(eTenyezo)
            End Select

' Every Select branch returns, so this label is reached only through On Error.
Err:

            Err.Raise(Err.Number, Err.Source, "DijTenyezo } " & Err.Description)

        End Function

        ' Függvény: különszolgáltatás hozzáadása.
        Public Overrides Function UjKulonszolg(ByVal oKulonszolg As clsKulonszolg, Optional ByVal sParam As String = "") As String

            '2. különszolgáltatás hozzáadása
            If oKulonszolg.sKSzolgId = "K_ENY" Then

                UjKulonszolg = MyBase.UjKulonszolg(oKulonszolg, sParam)
                ' The unit is set only after the base class accepted K_ENY. The item is then found
                ' again by its id.
                If UjKulonszolg = "" Then
                    Dim oENY As clsKSzENY = CType(Me("K_ENY"), clsKSzENY)
                    If oENY IsNot Nothing Then
                        oENY.SetEgyseg("DTS")
                        oENY = Nothing
                    End If
                End If

            Else

                UjKulonszolg = MyBase.UjKulonszolg(oKulonszolg, sParam)

            End If

        End Function

        Public Overrides Function Igenybeveheto() As String
            Igenybeveheto = ""
            ' K_LEZ without K_ENY is rejected. Any other combination gives an empty string, which
            ' means the item can be used.
            If IgenybevettKSzolgok.Eleme("K_LEZ") Then
                If Not IgenybevettKSzolgok.Eleme("K_ENY") Then
                    Igenybeveheto = "A postai lezárás különszolgáltatás csak értéknyilvánítással vehető igénybe!"
                End If
            End If
        End Function

        Public Overrides Function KulonszolgTorol(ByVal oKulonszolg As clsKulonszolg, Optional ByVal sParam As String = "") As String
            If oKulonszolg.sKSzolgId = "K_ENY" Then
                ' This mirrors Igenybeveheto: K_ENY cannot be removed while K_LEZ is still
                ' present.
                If IgenybevettKSzolgok.Eleme("K_LEZ") Then
                    KulonszolgTorol = "A " & IgenybevettKSzolgok("K_LEZ").KulonSzolg.sNev & " különszolgáltatás csak értéknyilvánítással vehető igénybe!"
                Else
                    KulonszolgTorol = MyBase.KulonszolgTorol(oKulonszolg, sParam)
                End If
            Else
                KulonszolgTorol = MyBase.KulonszolgTorol(oKulonszolg, sParam)
            End If
        End Function

        Public Overrides Function SetSuly(ByRef dSuly As Decimal) As String
            SetSuly = MyBase.SetSuly(dSuly)
        End Function

        Protected Friend Overrides Sub UpdateEntity()

        End Sub

        Public Overrides Function UpdateAzonosito(ByVal iSorszam As Long) As String

            Dim sReturn As String

            Dim sAzon = "CC"
            Dim sSorszam As String

            ' Kiegészítjük a sorszámot 0-kal.
            sSorszam = iSorszam.ToString.PadLeft(8, "0")

            ' CDV hozzáadás.
            sSorszam &= clsPBFGlobal.GetCdvFromNemzetkoziRagszam(sSorszam)

            ' For serial 123 the result is "CC00000123", then the check digit, then "HU". It is
            ' kept in msAzonosito as well as being returned.
            sReturn = sAzon & sSorszam & "HU"
            Me.msAzonosito = sReturn

            Return sReturn

        End Function

    End Class

End Namespace
