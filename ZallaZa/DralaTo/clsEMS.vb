Namespace DralaTo
    ''' <summary>
    ''' EMS küldemény 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsEMS
        Inherits clsNemzetkoziBase

        ''' <summary>
        ''' Starts as "N", the value of cMeretNemStandard. Nothing in this class changes it, and
        ''' DijTenyezo(dtMeret) returns it.
        ''' </summary>
        Private msMeret As String = "N" '0-nem szabvanyos, 1-szabvanyos
        ''' <summary>
        ''' Nothing until SetKezbIdeje is called. It is passed unchanged to the tariff lookup.
        ''' </summary>
        Private msKezbIdeje As String
        Private mlTavolsag As Int32
        Private mdSzorzosDij As Decimal
        ''' <summary>
        ''' Only SetKedvezmenyes changes this, and only after the condition object has accepted the
        ''' value.
        ''' </summary>
        Private mbKedvezmenyes As Boolean
        ''' <summary>
        ''' Értékhatár
        ''' </summary>
        ''' <remarks></remarks>
        Private mdErtekHatar As Decimal = 0

        ''' <summary>
        ''' Súlyhatár
        ''' </summary>
        ''' <remarks></remarks>
        Private mdSulyHatar As Decimal = 0
        Private msFelvetelIdopontja As String

        Public Property sFelvetelIdopontja() As String
            Get
                Return msFelvetelIdopontja
            End Get
            Set(value As String)
                msFelvetelIdopontja = value
            End Set
        End Property

        ''' <summary>
        ''' Adott értékhatár
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ErtekHatar() As Decimal
            Get
                Return mdErtekHatar
            End Get
        End Property

        ''' <summary>
        ''' Adott súlyhatár
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property SulyHatar() As Decimal
            Get
                Return mdSulyHatar
            End Get
        End Property

        ''' <summary>
        ''' Kézbesítés időpontja
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property KezbIdeje() As String
            Get
                Return msKezbIdeje
            End Get
        End Property

        ''' <summary>
        ''' Viszonylat szerinti távolság
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Tavolsag() As Int32
            Get
                Return mlTavolsag
            End Get
        End Property

        ''' <summary>
        ''' Kedvezményes-e a szállítás
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Kedvezmenyes() As Boolean
            Get
                Return mbKedvezmenyes
            End Get
        End Property

        ''' <summary>
        ''' Inicializálás
        ''' </summary>
        ''' <param name="vsSzolgId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Initialize(Optional ByVal vsSzolgId As String = "") As String
            ' Always returns an empty string, so failures inside Init reach the caller only as
            ' exceptions.
            Init(vsSzolgId, Me)

            Return ""
        End Function

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Kézbesítés időpontjának beállítása
        ''' </summary>
        ''' <param name="sKezbIdeje">kézbesítés időpontja</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SetKezbIdeje(ByRef sKezbIdeje As String) As String
            msKezbIdeje = sKezbIdeje
            Return ""
        End Function

        ''' <summary>
        ''' Viszonylat szerinti távolság beállítása
        ''' </summary>
        ''' <param name="lTavolsag">viszonylat szerinti távolság</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SetTavolsag(ByRef lTavolsag As Int32) As String
            mlTavolsag = lTavolsag
            Return ""
        End Function

        ''' <summary>
        ''' Kedvezményes szállítás beállítása
        ''' </summary>
        ''' <param name="bKedv">kedvezményes szállítás (igen/nem)</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SetKedvezmenyes(ByVal bKedv As Boolean) As String
            Const csFv = "SetKedvezmenyes"
            Dim sErrMsg As String = ""
            On Error GoTo Hiba
            Dim sKedv As String = Nothing

            ' True maps to cPRINT ("1") and False to cPAKK ("0"), the same mapping
            ' BAlapDijszamitas and DijTenyezo use.
            sKedv = IIf(bKedv, cPRINT, cPAKK)

            ' If the condition object rejects the value, the stored flag keeps its previous value
            ' and the message is returned. Nothing is thrown in that case.
            If IgenybevettSzolg.Feltetel.SetKedvezm(sKedv) Then
                mbKedvezmenyes = bKedv
            Else
                sErrMsg = "A küldemény típusa a megadott feltételek mellett nem lehet " & IIf(bKedv, "PRINT", "PACK") & "!"
            End If
            Return sErrMsg

Hiba:
            Err.Raise(Err.Number, Err.Source, csFv & " } " & Err.Description)
        End Function

        ''' <summary>
        ''' Az EMS szolgáltatásként igénybe vehető-e a kedvezményes tarifájú szállítás
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function KedvezmenyesSzukseges() As Boolean
            ' Returns True when the weight is at or below the k_sulyh_kedv limit; otherwise it
            ' falls through and returns False. It does not set the flag itself, so SetKedvezmenyes
            ' still has to be called.
            If CType(IgenybevettSzolg.AlapSzolg.GetParam(cParKSulyhKedv), Decimal) >= Me.Suly Then
                Return True
            End If
        End Function

        ''' <summary>
        ''' Alapdíj számítása
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function AlapdijSzamitas() As String
            Dim sErrMsg As String
            Dim lSuly As Integer
            Dim dDij As Decimal
            ' If Suly is Decimal, the weight is rounded half to even before pricing, the same as
            ' in clsCsomag.
            lSuly = CType(Suly, Integer)
            sErrMsg = BAlapDijszamitas(lSuly, dDij)
            IgenybevettSzolg.Alapdij = dDij

            Return sErrMsg
        End Function

        ''' <summary>
        ''' Alapdíj számítása
        ''' </summary>
        ''' <param name="vlSuly"></param>
        ''' <param name="vdDij"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function BAlapDijszamitas(ByRef vlSuly As Integer, ByRef vdDij As Decimal) As String
            Dim sErrMsg As String = ""
            Try

                Dim dszs As New ClsStr1.sclsAlapszolgDij
                dszs.sSzolg = IgenybevettSzolg.AlapSzolg.sSzolgId
                dszs.sVszlt = Viszonylat
                ' SetKedvezmenyes and SetKezbIdeje must run before pricing. Otherwise the lookup
                ' gets "0" and Nothing.
                dszs.sKedv = IIf(mbKedvezmenyes, cPRINT, cPAKK)
                dszs.sSulyhatarok = vlSuly
                dszs.sKezbIdo = msKezbIdeje
                ' Unlike clsCsomag, the lookup's message is passed back to the caller.
                sErrMsg = clsPBFGlobal.AlapszolgDij(Me, dszs, vdDij, mdErtekHatar, mdSulyHatar)

            Catch ex As Exception
                Throw New Exception(Me.GetType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & "} " & ex.Message & "(" & If((ex.InnerException Is Nothing), "", ex.InnerException.Message) & ")", ex.InnerException)
            End Try
            Return sErrMsg
        End Function

        ''' <summary>
        ''' Portó
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Porto() As Decimal
            Const csFv = "Porto"
            On Error GoTo Hiba

            Porto = 0

            ' cKSzPorto is "K_BER", the same code as cKSzCimzettFizet, so this check is true
            ' whenever the recipient-pays service is on the list.
            If Me(cKSzPorto) IsNot Nothing Then
                ' The fee is computed in postage mode, the time-guarantee fee is taken out, and
                ' then the fee is recomputed in normal mode. For example, 5000 − 1200 = 3800. On a
                ' non-empty message, Porto stays 0 and the normal-mode pass is skipped.
                If FizdijSzamitas(True) = "" Then
                    If Me(cKSzIdogarancia) Is Nothing Then
                        Porto = IgenybevettSzolg.FizDij
                    Else
                        Porto = IgenybevettSzolg.FizDij - Me(cKSzIdogarancia).FizDij
                    End If

                    ' A küldemény fizetendő díjának újraszámítása
                    FizdijSzamitas(False)
                End If
            End If

            Exit Function
Hiba:
            Err.Raise(Err.Number, Err.Source, csFv & " } " & Err.Description)
        End Function

        ''' <summary>
        ''' Fizetendő díj kiszámítása
        ''' </summary>
        ''' <param name="vbPortohoz">Portóhoz vett-e már különszolg.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function FizdijSzamitas(Optional ByVal vbPortohoz As Boolean = False) As String
            FizdijSzamitas = MyBase.FizdijSzamitas(vbPortohoz)
        End Function

        ''' <summary>
        ''' Paraméterként szereplő dijtenyezőhöz a paraméterként megadott érték
        ''' beállítása.
        ''' Egyedi kezelést
        ''' </summary>
        ''' <param name="eTenyezo">separáltsági mező típusa</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function DijTenyezo(Optional ByVal eTenyezo As clsIgenybevettSzolg.EDijTenyezo = clsIgenybevettSzolg.EDijTenyezo.dtViszonylat) As String
            Const csFv = "DijTenyezo"
            On Error GoTo Hiba

            Select Case eTenyezo
                Case Is = EDijTenyezo.dtKedv
                    ' Numeric factors come back as text: the limits and the distance are converted
                    ' using the current culture, and the discounted flag comes back as "1"/"0".
                    Return IIf(mbKedvezmenyes, cPRINT, cPAKK)
                Case Is = EDijTenyezo.dtKezbIdo
                    Return msKezbIdeje
                Case Is = EDijTenyezo.dtErtekHatar
                    Return mdErtekHatar
                Case Is = EDijTenyezo.dtSulyHatar
                    Return mdSulyHatar
                Case Is = EDijTenyezo.dtTavolsag
                    Return mlTavolsag
                Case Is = EDijTenyezo.dtMeret
                    'hossz+széles+szélesség
                    Return msMeret
                Case Else
                    Return MyBase.DijTenyezo(eTenyezo)
            End Select

            Exit Function
Hiba:
            Err.Raise(Err.Number, Err.Source, csFv & "  } " & Err.Description)
        End Function

        ''' <summary>
        ''' Entitás létrehozását, keresését, vagy módosítását végzi
        ''' a megfelelő párosított rekord alapján
        ''' </summary>
        ''' <remarks></remarks>
        Protected Friend Overrides Sub UpdateEntity()
        End Sub

        ''' <summary>
        ''' Azonosító frissítése
        ''' </summary>
        ''' <param name="iSorszam"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function UpdateAzonosito(ByVal iSorszam As Long) As String
            Dim sEAN As String = "EA"
            Dim sCim As String = ""


            ' Same layout as clsCsomag, but with the "EA" prefix: 42 becomes "EA00000042" followed
            ' by the check digit and "HU". Serials above eight digits make the identifier longer.
            sCim = iSorszam.ToString.PadLeft(8, "0"c)
            sCim = sCim & clsPBFGlobal.GetCdvFromNemzetkoziRagszam(sCim)
            msAzonosito = String.Format("{0}{1}{2}", sEAN, sCim, "HU")


            UpdateAzonosito = msAzonosito


        End Function
    End Class

End Namespace
