Namespace DralaTo
    ''' <summary>
    ''' Csomag küldemény
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsCsomag
        Inherits clsNemzetkoziBase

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

        ''' <summary>
        ''' Adott értékhatár
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ErtekHatar() As Decimal
            Get
                ' Stays 0 until the tariff lookup in BAlapDijszamitas has run. Nothing else in
                ' this class assigns the field.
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
        ''' Inicializálás
        ''' </summary>
        ''' <param name="sSzolgId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Initialize(Optional ByVal sSzolgId As String = "") As String
            Dim sErrMsg As String = Nothing
            Init(sSzolgId, Me)

            ' An error text from SetSzallMod is thrown rather than returned, so a failure reaches
            ' the caller only as an exception.
            sErrMsg = SetSzallMod("")
            If sErrMsg <> "" Then Throw New Exception(sErrMsg)

            Return sErrMsg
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
            ' If Suly is Decimal, CType rounds half to even, for example 1250.5 becomes 1250 and
            ' 1251.5 becomes 1252. A weight outside the Integer range throws OverflowException.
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
            Try

                Dim dszs As New ClsStr1.sclsAlapszolgDij
                dszs.sSzolg = IgenybevettSzolg.AlapSzolg.sSzolgId
                dszs.sVszlt = Viszonylat

                dszs.sSulyhatarok = vlSuly

                ' The same two limit fields are passed in here. ErtekHatar, SulyHatar and
                ' DijTenyezo read them afterwards.
                clsPBFGlobal.AlapszolgDij(Me, dszs, vdDij, mdErtekHatar, mdSulyHatar)

            Catch ex As Exception
                ' The message becomes "<type>.BAlapDijszamitas} <message>(<inner message>)", with
                ' empty parentheses when there is no inner exception.
                Throw New Exception(Me.GetType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & "} " & ex.Message & "(" & If((ex.InnerException Is Nothing), "", ex.InnerException.Message) & ")", ex.InnerException)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Fizetendő díj számítása
        ''' </summary>
        ''' <param name="vbPortohoz">Portóhoz vett-e már különszolgáltatást</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function FizdijSzamitas(Optional ByVal vbPortohoz As Boolean = False) As String
            FizdijSzamitas = MyBase.FizdijSzamitas(vbPortohoz)
        End Function

        ''' <summary>
        ''' Paraméterként szereplő dijtenyezőhöz a paraméterként megadott érték
        ''' beállítása.
        ''' </summary>
        ''' <param name="eTenyezo">separáltsági mező típusa</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function DijTenyezo(Optional ByVal eTenyezo As clsIgenybevettSzolg.EDijTenyezo = clsIgenybevettSzolg.EDijTenyezo.dtViszonylat) As String
            Const csFv = "DijTenyezo"
            On Error GoTo Hiba

            ' dtKezbHely and dtMeret return Nothing and never reach the base class. The Decimal
            ' limits are converted to text using the current culture.
            Select Case eTenyezo
                Case Is = EDijTenyezo.dtKezbHely
                Case Is = EDijTenyezo.dtMeret
                    'hossz+széles+szélesség
                Case Is = EDijTenyezo.dtErtekHatar
                    Return mdErtekHatar
                Case Is = EDijTenyezo.dtSulyHatar
                    Return mdSulyHatar
                Case Else
                    Return MyBase.DijTenyezo(eTenyezo)
            End Select

            Exit Function
Hiba:
            Err.Raise(Err.Number, Err.Source, csFv & " } " & Err.Description)
        End Function

        ''' <summary>
        ''' Küldeményhez rendelt különszolgáltatás felvétele a küldemény
        ''' különszolgáltatás listájára, a szolgáltatásfüggő mezők beállításával
        ''' </summary>
        ''' <param name="oKulonszolg">hozzáadandó különszolgáltatás</param>
        ''' <param name="sParam">Kézi különszolgáltatás hozzáadásakor opcionális paraméter lehet,
        ''' a kézi különszolgáltatás azonosítója, az 1:n-es különszolgáltatások azonosíójával együtt</param>
        ''' <returns></returns>
        ''' <remarks>Egyedi kezelést</remarks>
        Public Overrides Function UjKulonszolg(ByVal oKulonszolg As clsKulonszolg, Optional ByVal sParam As String = "") As String
            Dim sErrMsg As String


            ' The unit "DTS" is set on the instance held in the list, and only after the base
            ' class has added it without an error.
            If oKulonszolg.sKSzolgId = cKSzErteknyilvanitas Then ' Ha értéknyilvánítás különszolgáltatás 
                sErrMsg = MyBase.UjKulonszolg(oKulonszolg, sParam)
                If sErrMsg = "" Then
                    Dim obj As clsKSzENY = Me(cKSzErteknyilvanitas)

                    If obj IsNot Nothing Then
                        obj.SetEgyseg("DTS")
                        obj = Nothing
                    End If
                End If
            Else
                sErrMsg = MyBase.UjKulonszolg(oKulonszolg, sParam)
            End If

            Return sErrMsg
        End Function

        Public Overrides Function Igenybeveheto() As String
            Dim sMsg As String = ""
            ' Postal sealing requires value declaration. An empty message means the combination is
            ' allowed.
            If IgenybevettKSzolgok.Eleme(cKSzPostaiLezaras) Then
                If Not IgenybevettKSzolgok.Eleme(cKSzErteknyilvanitas) Then
                    sMsg = "A postai lezárás különszolgáltatás csak értéknyilvánítással vehető igénybe!"
                End If
            End If

            Return sMsg
        End Function

        Public Overrides Function KulonszolgTorol(ByVal oKulonszolg As clsKulonszolg, Optional ByVal sParam As String = "") As String
            Dim sErrMsg As String
            ' This is the other half of the rule in Igenybeveheto. Value declaration cannot be
            ' removed while sealing is present, so sealing has to be removed first.
            If oKulonszolg.sKSzolgId = cKSzErteknyilvanitas Then ' Ha értéknyilvánítás különszolgáltatás 
                ' akkor postai lezárás mellett nem törölhető
                If IgenybevettKSzolgok.Eleme(cKSzPostaiLezaras) Then
                    sErrMsg = "A " & IgenybevettKSzolgok(cKSzPostaiLezaras).KulonSzolg.sNev & " különszolgáltatás csak értéknyilvánítással vehető igénybe!"
                Else
                    sErrMsg = MyBase.KulonszolgTorol(oKulonszolg, sParam)
                End If
            Else
                sErrMsg = MyBase.KulonszolgTorol(oKulonszolg, sParam)
            End If

            Return sErrMsg
        End Function

        ''' <summary>
        ''' Küldemény súlyának beállítása
        ''' </summary>
        ''' <param name="dSuly">küldemény súlya</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function SetSuly(ByRef dSuly As Decimal) As String
            SetSuly = MyBase.SetSuly(dSuly)
        End Function

        ''' <summary>
        ''' Entitás létrehozását, keresését, vagy módosítását végzi
        ''' a megfelelő párosított rekord alapján
        ''' </summary>
        ''' <remarks></remarks>
        Protected Friend Overrides Sub UpdateEntity()
        End Sub

        Public Overrides Function UpdateAzonosito(ByVal iSorszam As Long) As String
            Dim sEAN As String = "CC"
            Dim sCim As String = ""


            ' The layout is "CC", then 8 digits, then a check digit, then "HU", for 13 characters
            ' in total. For example, 1234 becomes "CC00001234" followed by the check digit and
            ' "HU". PadLeft never shortens, so a serial above 99999999 makes the identifier
            ' longer.
            sCim = iSorszam.ToString.PadLeft(8, "0"c)
            sCim = sCim & clsPBFGlobal.GetCdvFromNemzetkoziRagszam(sCim).ToString
            msAzonosito = String.Format("{0}{1}{2}", sEAN, sCim, "HU")


            Return msAzonosito


        End Function
    End Class

End Namespace
