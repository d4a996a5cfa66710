' Holds the state of one item built on clsKSZIgSzolg: mdSuly, the Berment amount and mode,
' Viszonylat, SzallMod, the VakokIrasa flag, the Dijhiteles sender, and the Cimzett and Felado
' clsCim objects. Most setters pass the value to IgenybevettSzolg.Feltetel first and store it only
' if that accepts it. On refusal they return message text, and an empty string means success. Init
' runs the base Init and then Kezdoertekadas, whose SetSzallMod call leads through
' ViszonylatMeghatarozas to SetViszonylat and SetRelacio, so the relation is set from the
' Cimzett's Orszag. FizdijSzamitas adjusts the amounts worked out by the base class, and Porto,
' DijKod, KszDijKod, PostaiTermek and DijTenyezo read the stored values to build codes and factors
' for callers.
Namespace DralaTo
Public Class clsKuldemeny
	Inherits clsKSZIgSzolg

    ''' <summary>
    ''' Set only by SetSuly, and only after Feltetel.SetSuly accepts the value. DijTenyezo returns
    ''' it for dtSuly and rounds it with CInt before SulyHatarTomeges uses it.
    ''' </summary>
    Private mdSuly As Decimal
	''' <summary>
	''' Stored by SetBermentosszeg without any check. FizdijSzamitas subtracts it from FizDij and
	''' floors the result at 0.
	''' </summary>
	Private mdBermentOsszeg As Decimal
	''' <summary>
	''' Holds only "BermentEtikett" or "BermentBelyeg", because SetBMode rejects every other value.
	''' Kezdoertekadas sets "BermentEtikett", and the second DijKod path needs that value.
	''' </summary>
	Private msBMode As String
	''' <summary>
	''' SetViszonylat stores "T" for both "T" and "H". It leaves this field unchanged for "K" and
	''' stores any other value as given. Kezdoertekadas resets it to "".
	''' </summary>
	Private msViszonylat As String
	Private msSzallmod As String
	''' <summary>
	''' While True, FizdijSzamitas zeroes FizAlapdij and every FizDij of the IgenybevettKSzolgok,
	''' and the second DijKod path returns "".
	''' </summary>
	Private mbVakokIrasa As Boolean
	Private msKezbModja As String
	''' <summary>
	''' A non-empty value makes FizdijSzamitas zero the amounts and sum them again after the Berment
	''' subtraction.
	''' </summary>
	Private msDijhitelesFelado As String
	Private msDijhitelesFeladoNev As String
	Private moCimzett As clsCim
	Private moFelado As clsCim
	''' <summary>
	''' Cache built from KezelesiMod followed by Relacio, or just "K" when Relacio is "K".
	''' SetViszonylat rebuilds it every time, and Cimadatok fills it only while it is empty.
	''' </summary>
	Private msCimadat As String
	''' <summary>
	''' EtikettNovel overwrites this value and EtikettSzamlal sets it to 1. The second DijKod path
	''' requires it to be 0.
	''' </summary>
	Private mlNyomottEtikett As Integer
	Private mlDarab As Integer
    ''' <summary>
    ''' An empty string means the getter reports "1". The setter keeps only numeric text.
    ''' </summary>
    Private msTomegesKedvezmenyDarab As String

    Private msOsszesIdogarantaltCsomagDarabszama As String

    Private msSzabvanyDijKodSuly As String

    ''' <summary>
    ''' Filled lazily from clsPBFGlobal.sPHDijTipus by sDijTipus.
    ''' </summary>
    Private msDijTipus As String

    Private msSajatAzonosito As String = ""
    ''' <summary>
    ''' When True, removing K_FEL through KulonszolgTorol leaves store_K_FEL unchanged.
    ''' </summary>
    Private mbKulonszolgTorlesArazasbol As Boolean = False

	''' <summary>
	''' moCimzett and moFelado are assigned only in the constructor, so this getter and oCimzett
	''' return the same instance every time. Changes made through either one act on this item.
	''' </summary>
	Public Overridable Function GetCimzett() As clsCim
		GetCimzett = moCimzett
	End Function

	Public Overridable Function GetFelado() As clsCim
		GetFelado = moFelado
	End Function

    ''' <summary>
    ''' Runs the base calculation with vbPortohoz True and reads FizDij from it. It then calls
    ''' FizdijSzamitas again so the stored amounts end up as a normal calculation leaves them.
    ''' </summary>
    Public Overridable Function Porto() As Decimal
        Dim vdPorto As Decimal

        Dim sError As String

        Try
            vdPorto = 0
            sError = FizdijSzamitas(True)

            If sError = "" Then
                'A feldolgozási szolgáltatásokat itt nem kell számítani, mert a POB erre áll és
                'az alapján számoljuk az árszabást - 43410 - 2005.03.02.
                vdPorto = IgenybevettSzolg.FizDij
                ' Recalculates without the porto flag so that the stored fees return to their
                ' normal state. The porto has already been read above. Porto is 0 if the first
                ' calculation reports an error; an exception is passed on to the caller.
                sError = FizdijSzamitas() 'rendbetesszuk - 43410 2005.03.09.
            End If
            Porto = vdPorto
        Catch ex As Exception
            ' If the calculation throws, the amounts are calculated again without the flag before
            ' the exception is rethrown. The rethrown exception is wrapped with the type and
            ' method name and keeps the original as its inner exception.
            FizdijSzamitas()
            Throw New Exception(Me.GetType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & "} " & ex.Message, ex)
        End Try
    End Function


	''' <summary>
	''' Checks the sSoronKKezb set of soIrSzam against sKulonSzolgId. For "K_DU" the set must
	''' contain "1" or "3", and for "K_MSZ" it must contain "2" or "3". A match returns "". A
	''' non-empty set without a match returns GetString(43) or GetString(44). An empty set returns
	''' GetString(45) and a missing soIrSzam returns GetString(46). Any other id with a non-empty
	''' set falls through both Select blocks and returns "". Example: a set holding "3" passes both
	''' ids, while a set holding only "1" fails "K_MSZ" with GetString(44).
	''' </summary>
	Friend Function CheckKezbPh(ByVal soIrSzam As ClsStr1.sclsIranyitoszam, ByVal sKulonSzolgId As String) As String

		' Any runtime error is raised again with the same number, and TypeName(Me) plus "
		' CheckKezbPh } " is put before its description.
		On Error GoTo CheckKezbPh_error

		Dim voHalm As ZallaZa.CommonLib.clsHalmaz
		Dim bVanKKezb As Boolean
		Dim bVanKijeloltKKezb As Boolean

		CheckKezbPh = ""

		If soIrSzam Is Nothing = False Then

			bVanKKezb = False
			bVanKijeloltKKezb = False

			If soIrSzam.sSoronKKezb <> "" Then

				bVanKKezb = True

				voHalm = New CommonLib.clsHalmaz(soIrSzam.sSoronKKezb)
                Select Case sKulonSzolgId
                    Case "K_DU"
                        bVanKijeloltKKezb = (voHalm.Eleme_e("1") Or voHalm.Eleme_e("3"))
                    Case "K_MSZ"
                        bVanKijeloltKKezb = (voHalm.Eleme_e("2") Or voHalm.Eleme_e("3"))
                End Select


			End If

			If bVanKijeloltKKezb = True Then
				'Ha ki van jelölve a soronkövetkezo
				Exit Function
			Else
				If bVanKKezb = True Then
					Select Case sKulonSzolgId
						Case "K_DU"
                            CheckKezbPh = clsResManager.GetString(43)
						Case "K_MSZ"
                            CheckKezbPh = clsResManager.GetString(44)
					End Select
                Else
                    'ha nincs soron kivüli kézbesítés
                    CheckKezbPh = clsResManager.GetString(45)
                End If
			End If

		Else
            'Ha nincsd iranyitoszam
            CheckKezbPh = clsResManager.GetString(46)

		End If

		Exit Function

CheckKezbPh_error:

		Err.Raise(Err.Number, Err.Source, TypeName(Me) & " CheckKezbPh } " & Err.Description)
		Exit Function

	End Function

	' 43394
    Public ReadOnly Property sDijTipus() As String
        Get
            ' The cache test is on the empty string, so if clsPBFGlobal.sPHDijTipus is itself ""
            ' it is read again on every access.
            If msDijTipus = "" Then
                msDijTipus = clsPBFGlobal.sPHDijTipus
            End If
            sDijTipus = msDijTipus
        End Get
    End Property

	''' <summary>
	''' Returns "1" when K_IDO is among the taken services and "2" when it is only among
	''' ValaszthatoKSzolgok. Otherwise it returns "". Any exception is swallowed and also gives "".
	''' </summary>
	Public ReadOnly Property sKezbIdo() As String

		Get
			Dim voIgKSzolg As clsKulonszolg

			sKezbIdo = ""

			Try
                If Me.Item("K_IDO") Is Nothing = True Then
                    If ValaszthatoKSzolgok.Eleme("K_IDO") = False Then
                        sKezbIdo = ""
                    Else
                        sKezbIdo = "2"
                    End If
                Else
                    sKezbIdo = "1"
                End If
            Catch ex As Exception

            End Try

		End Get
	End Property

    ''' <summary>
    ''' Left-pads the numeric "szabvany" parameter of K_FEL to four characters: "30" gives "0030"
    ''' and "12345" gives "2345". IsNumeric("") is False, so an empty or non-numeric parameter falls
    ''' back to "0030".
    ''' </summary>
    Private Function getSzabvanyDijKodSuly() As String
        If IsNumeric(clsPBFGlobal.GetSzolgParam("K_FEL", "", "szabvany")) Then
            getSzabvanyDijKodSuly = Right("0000" & clsPBFGlobal.GetSzolgParam("K_FEL", "", "szabvany"), 4)
        Else
            getSzabvanyDijKodSuly = "0030"
        End If
    End Function

    ''' <summary>
    ''' Once a numeric value has been stored, the setter cannot clear it back to "", because
    ''' IsNumeric("") is False. Text such as "abc" is ignored and the earlier value stays.
    ''' </summary>
    Public Property TomegesKedvezmenyDarab() As String
        Get


            If msTomegesKedvezmenyDarab = "" Then
                TomegesKedvezmenyDarab = "1"
            Else
                TomegesKedvezmenyDarab = msTomegesKedvezmenyDarab
            End If
        End Get
        Set(value As String)
            If IsNumeric(value) Then
                msTomegesKedvezmenyDarab = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works the same way as TomegesKedvezmenyDarab: an empty field reads as "1" and non-numeric
    ''' input is ignored.
    ''' </summary>
    Public Property OsszesIdogarantaltCsomagDarab() As String

        Get
            If msOsszesIdogarantaltCsomagDarabszama = "" Then
                OsszesIdogarantaltCsomagDarab = "1"
            Else
                OsszesIdogarantaltCsomagDarab = msOsszesIdogarantaltCsomagDarabszama
            End If
        End Get

        Set(value As String)
            If IsNumeric(value) Then
                msOsszesIdogarantaltCsomagDarabszama = value
            End If
        End Set

    End Property


    ''' <summary>
    ''' Both DijKod paths append this constant into their code string.
    ''' </summary>
    Public ReadOnly Property Feldolgozottsag() As String
        Get
            Return "S" ' always "S"
        End Get
    End Property

    Private Function GetSetFeldolgozottsag(Stat As String) As String
        Return "S"
    End Function


    ''' <summary>
    ''' These four membership tests must all be False for the second DijKod path to produce a code.
    ''' </summary>
    Private ReadOnly Property K_BOR_Igenybeveve As Boolean
		Get
			K_BOR_Igenybeveve = IgenybevettKSzolgok.Eleme("K_BOR")
		End Get
	End Property

	Private ReadOnly Property K_BEL_Igenybeveve As Boolean
		Get
			K_BEL_Igenybeveve = IgenybevettKSzolgok.Eleme("K_BEL")
		End Get
	End Property

	Friend ReadOnly Property K_BER_Igenybeveve As Boolean
		Get
			K_BER_Igenybeveve = IgenybevettKSzolgok.Eleme("K_BER")
		End Get
	End Property

	Friend ReadOnly Property K_PSZ_Igenybeveve As Boolean
		Get
			K_PSZ_Igenybeveve = IgenybevettKSzolgok.Eleme("K_PSZ")
		End Get
	End Property

	''' <summary>
	''' Returns text rather than a Boolean because DijKod appends the result directly. Any failure
	''' is rethrown as a new exception that carries only a fixed message.
	''' </summary>
	Public ReadOnly Property K_PRI_Igenybeveve As String
		Get
			Try
                If IgenybevettKSzolgok.Eleme("K_PRI") Then
                    Return "1"
                Else
                    Return "0"
                End If
            Catch ex As Exception
                Throw New Exception("Feldolgozottsásg megadás clsKuldemenyben!")
            End Try

		End Get
    End Property

    ''' <summary>
    ''' Walks the discounted special services in the order clsPBFGlobal returns them. A service
    ''' counts only if it is taken and its base-service set contains AlapSzolg.sSzolgId. "K_EFF"
    ''' adds its code only when GetTarolCsatorna is "E", sEFFCim is non-empty and K_ENY is not
    ''' taken, while every other service adds its KSzDijKod. Empty codes are skipped and the rest
    ''' are joined with commas, so codes "X1" and "Y2" give "X1,Y2" and no qualifying service gives
    ''' "".
    ''' </summary>
    Public ReadOnly Property KszDijKod(ByVal sEFFCim As String) As String

        Get

            Dim sTemp As String
            ' start CIMIR-6570 : 2022.03.20.

            Dim sReturn As String = ""
			Dim voKSZ As clsIgKulonSzolg
			Dim sKszDijKod As String

            For Each sTemp In clsPBFGlobal.getKedvezmenyesKulonSzolgaltatasok
                If IgenybevettKSzolgok.Eleme(sTemp) And clsPBFGlobal.getKedvezmenyesSzolgaltatasokKSZHez(sTemp).Eleme_e(AlapSzolg.sSzolgId) Then
                    voKSZ = IgenybevettKSzolgok.Item(sTemp)
                    sKszDijKod = ""
                    Select Case voKSZ.KulonSzolg.sKSzolgId
                        Case "K_EFF"
                            If CType(voKSZ, clsKSzEFFC).GetTarolCsatorna = "E" And sEFFCim <> "" And IgenybevettKSzolgok.Eleme("K_ENY") = False Then
                                sKszDijKod = voKSZ.KSzDijKod
                            End If
                        Case Else
                            sKszDijKod = voKSZ.KSzDijKod
                    End Select

                    If sKszDijKod <> "" Then
                        If sReturn = "" Then
                            sReturn = sKszDijKod
                        Else
                            sReturn = sReturn & "," & sKszDijKod
                        End If

                        voKSZ = Nothing
                    End If
                End If
            Next

            Return sReturn
            ' end CIMIR-6570 : 2022.03.20.
        End Get

    End Property

    Public ReadOnly Property IdogarantaltbaSzamit As Boolean
        Get
            Return False ' CIMIR-2103 - this term should not be sent
        End Get
    End Property


    ''' <summary>
    ''' Builds one of two codes, or returns "". Base service "A_114_KCR" always takes the first path
    ''' and returns from it early. Every other service gets a code only when all conditions at the
    ''' second If hold.
    ''' </summary>
    Public ReadOnly Property DijKod() As String

        Get

            Dim sKezelesiMod As String
            Dim sSid As String = ""
            Dim sError As String = ""
            Dim sTemp As String = ""
            Dim voEFF As clsIgKulonSzolg
            Dim voUVT As clsIgKulonSzolg
            Dim sReturn As String = ""


            If AlapSzolg.sSzolgId = "A_114_KCR" Then

                ' Example: a DijTenyezo dtMeret of "1" with a "szabvany" parameter of 30 gives
                ' "KDM00" & "S" & "0030" & "1" = "KDM00S00301". Any other dtMeret value uses the
                ' padded SulyHatarTomeges limit followed by "0" instead.
                sSid = "KDM00" & Feldolgozottsag

                ' CIMIR-2161 - minden meret / suly parameterre kodot kell kuldeni}
                'CIMIR-4595
                Select Case DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtMeret)
                    Case "1", "" ' szabvany
                        sSid &= getSzabvanyDijKodSuly() & "1" ' suly szerint 30, 1
                    Case Else ' nem szabvany
                        'Suly meret
                        sSid &= Right("0000" & DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSulyHatarTomeges), 4) & "0"
                End Select
                ' CIMIR-2161  }
                sReturn = sSid

                Return sReturn '  Nem kell tobb semmit feldolgozni

            End If

            ' VB's And evaluates every operand, so each membership property here is read even
            ' after an earlier test fails. If any condition is False, sReturn stays "".
            If (clsPBFGlobal.getKedvezmenyesKulonSzolgaltatasok.Eleme_e(AlapSzolg.sSzolgId) AndAlso mbVakokIrasa = False) And
                K_BOR_Igenybeveve = False And K_BEL_Igenybeveve = False And K_PSZ_Igenybeveve = False And K_BER_Igenybeveve = False And
                Relacio = "B" And
                (msBMode = "BermentEtikett" And mlNyomottEtikett = 0) Then
                'msBMode = "BermentEtikett" Bermentoetikett esetén nem sorszámmal küldik be ilyenkor
                'msBMode = "BermentBelyeg" Bermentoetikett esetén sorszámmal küdik be ilyenkor - egyelőre mi mindig a sementoetikettet tudjuk csak kezelni ezért ez van a POBban.


                'CIMIR-4595
                'Suly meret
                ' CIMIR-2161 - minden meret / suly parameterre kodot kell kuldeni}
                Select Case DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtMeret)
                    ' A dtMeret of "1" or "" takes the szabvany value with a trailing flag of "1".
                    ' Any other dtMeret value takes the padded SulyHatarTomeges limit with "0".
                    ' That flag is kept in sError and appended last.
                    Case "1", ""
                        sTemp = getSzabvanyDijKodSuly()
                        sError = "1"
                    Case Else
                        'Suly meret
                        sTemp = Right("0000" & DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtSulyHatarTomeges), 4)
                        sError = "0"
                End Select
                ' CIMIR-2161  }

                Dim sKPri As String = K_PRI_Igenybeveve

                ' Maps KezelesiMod 1 to "1", both 2 and 3 to "2", and every other value to "0".
                Select Case KezelesiMod
                    Case 1, 2
                        sKezelesiMod = KezelesiMod
                    Case 3
                        sKezelesiMod = "2"
                    Case Else
                        sKezelesiMod = "0"
                End Select

                ' Example: szabvany "0030", KezelesiMod 3, a base service id ending in "MPK" and
                ' K_PRI taken give "0030"&"2"&"S"&"MPK"&"1"&"1" = "00302SMPK11".
                sSid = sTemp & sKezelesiMod
                sSid = sSid & Feldolgozottsag


                sSid = sSid & Right(AlapSzolg.sSzolgId, 3) 'We set service


                sSid = sSid & sKPri
                sSid = sSid & sError

                sReturn = sSid

            End If
            DijKod = sReturn

        End Get

    End Property


    ' as result "0" is send
    Public Overridable Function FeldolgSzukseges() As String
        ' egyelore nem foglalkozunk feldolg. szuk.-el#
        Return "0"
    End Function

    ''' <summary>
    ''' Returns FizDij as the most recent FizdijSzamitas left it. It does not calculate anything
    ''' again.
    ''' </summary>
    Public ReadOnly Property FeladasiDij() As Decimal
        Get
            FeladasiDij = IgenybevettSzolg.FizDij
        End Get
    End Property

	Public ReadOnly Property Viszonylat() As String
		Get
			Viszonylat = msViszonylat

		End Get
    End Property

    ''' <summary>
    ''' Returns "1" for "V_EMS_1", and for "V_CSG_1" only while Relacio is "K". Every other variant,
    ''' and "V_CSG_1" with any other Relacio, returns "0".
    ''' </summary>
    Public Overridable ReadOnly Property KellSulyAR() As String
        Get
            Select Case SzolgValtozat.sValtozatId
                Case "V_CSG_1"
                    If Relacio = "K" Then
                        KellSulyAR = "1"
                    Else
                        KellSulyAR = "0"
                    End If
                Case "V_EMS_1"
                    KellSulyAR = "1"
                Case Else
                    KellSulyAR = "0"
            End Select
        End Get

    End Property

    Public ReadOnly Property Suly() As Decimal
		Get
			Suly = mdSuly

		End Get
	End Property

	Public ReadOnly Property Bermentosszeg() As Decimal
		Get
			Bermentosszeg = mdBermentOsszeg

		End Get
	End Property

	Public ReadOnly Property BMode() As String
		Get
			BMode = msBMode

		End Get
	End Property

    Public ReadOnly Property EredetiCimadatok() As String
        Get
            EredetiCimadatok = msCimadat
        End Get
    End Property

    Friend ReadOnly Property SzallMod() As String
        Get
            SzallMod = msSzallmod

		End Get
	End Property

	Public ReadOnly Property VakokIrasa() As Boolean
		Get
			VakokIrasa = mbVakokIrasa
		End Get
	End Property

	Public ReadOnly Property KezbModja() As String
		Get
			KezbModja = msKezbModja

		End Get
    End Property

    Public ReadOnly Property DijhitelesFelado() As String
        Get
            DijhitelesFelado = msDijhitelesFelado
        End Get
    End Property

    Public ReadOnly Property DijhitelesFeladoNev() As String
        Get
            DijhitelesFeladoNev = msDijhitelesFeladoNev
        End Get
    End Property

    ''' <summary>
    ''' The two clsCim objects are created here and never replaced, so GetCimzett, GetFelado,
    ''' oCimzett and oFelado never return Nothing.
    ''' </summary>
    Public Sub New()

        MyBase.New()
        moCimzett = New clsCim
        moFelado = New clsCim

	End Sub

    Public Overridable Function oCimzett() As clsCim

        oCimzett = moCimzett

    End Function

    Public Overridable Function oFelado() As clsCim

        oFelado = moFelado

    End Function

    ''' <summary>
    ''' K_NEU is removed first, whether or not the new value is accepted. Feltetel.SetOrszag must
    ''' accept sOrszId before the Cimzett's Orszag changes. After that, K_PRI may be added and the
    ''' relation worked out again. If Relacio is then "K", an existing K_UVT is removed and added
    ''' again, keeping its earlier Osszeg. If Feltetel refuses the value, the Orszag is left
    ''' unchanged and the returned message ends with oOrszag.sNev.
    ''' </summary>
    Public Function SetOrszag(ByRef oOrszag As ClsStr1.sclsOrszag, Optional ByVal bForce As Boolean = False) As String

        Dim voKSZ As clsIgKulonSzolg
        Dim sError As String = ""

        'Vegyuk ki a neutrális viszonylat kiegész.kszolg-it
        voKSZ = Me.Item("K_NEU")
        If Not voKSZ Is Nothing Then EltavolitKSzolgot(voKSZ.KulonSzolg)

        If IgenybevettSzolg.Feltetel.SetOrszag(oOrszag.sOrszId) Then
            moCimzett.Orszag = oOrszag

            ' CIMIR-7587 : 2022.10.20. : do not create K_PRI among services when K_ENY was selected in closedCIMIR
            sError = ElsobbsegiIgenybe(True)

            If sError = "" Then
                sError = ViszonylatMeghatarozas()
            End If

            'ha belföldrol teszunk be kulföldi orszagba akkor a rávándorló szolg. automatikusan 
            'be van véve!
            If Relacio = "K" Then
                voKSZ = Me.Item("K_UVT")
                If Not voKSZ Is Nothing Then
                    Dim vdTeljesOsszeg As Decimal
                    Dim voUVT As clsKSzUVT

                    voUVT = voKSZ
                    vdTeljesOsszeg = voUVT.Osszeg
                    EltavolitKSzolgot(voKSZ.KulonSzolg)
                    If ValaszthatoKSzolgok.Eleme("K_UVT") Then
                        ' From here to the end of the function errors are not raised. A failed
                        ' UjKulonszolg is detected through Err.Number, and in that case K_UVT
                        ' stays removed.
                        On Error Resume Next
                        UjKulonszolg(ValaszthatoKSzolgok.Item("K_UVT"), "")
                        If Err.Number = 0 Then
                            voUVT = IgenybevettKSzolgok.Item("K_UVT")
                            If Not voUVT Is Nothing Then
                                voUVT.SetEgyseg("")
                                voUVT.SetOsszeg(vdTeljesOsszeg)

                                'INCIMIR-1691
                                Dim voESV = ErtelmezettValutanem("K_UVT")
                                ' ErtelmezettValutanem returns Nothing when the Feltetel call
                                ' throws. In that case, and for an empty list, the Egyseg stays
                                ' "".
                                If (voESV Is Nothing) Then
                                    'do NOTHING
                                ElseIf (voESV.count > 0) Then
                                    voUVT.SetEgyseg(voESV.First.sValutanemId)
                                Else
                                    'do NOTHING 
                                End If
                                'INCIMIR-1691

                            End If
                            voUVT = Nothing
                        Else
                            Err.Clear()
                        End If
                    End If
                End If
            End If
        Else
            sError = "A küldemény nem adható fel a kiválasztott országba: " & oOrszag.sNev
        End If
        SetOrszag = sError
    End Function

    ''' <summary>
    ''' "T" and "H" both store "T", clear the Feltetel Orszag if the item was "K", and switch the
    ''' relation to "B". "K" switches the relation without touching msViszonylat. Any other value is
    ''' stored without changing the relation. msCimadat is rebuilt every time: KezelesiMod 2 with
    ''' Relacio "B" gives "2B", and Relacio "K" gives "K".
    ''' </summary>
    Public Function SetViszonylat(ByRef sViszonylat As String) As String

        Dim sError As String = ""
        Select Case sViszonylat
            Case "T", "H"
                msViszonylat = "T" 
                If Relacio = "K" Then IgenybevettSzolg.Feltetel.SetOrszag("")
                sError = SetRelacio("B")
            Case "K"
                sError = SetRelacio("K")
            Case Else
                msViszonylat = sViszonylat
        End Select

		Dim sCimadat As String = Relacio
		If sCimadat <> "K" Then sCimadat = MyBase.KezelesiMod & sCimadat
        msCimadat = sCimadat


        SetViszonylat = sError

    End Function

	Public Sub RemoveIranyitoszam()

	End Sub

    ''' <summary>
    ''' For Relacio "K" the Cimzett's result is returned as it is. Otherwise a successful value also
    ''' calls SetViszonylat("T"), which switches the relation to "B", and any message that call
    ''' returns is not passed on.
    ''' </summary>
    Public Overridable Function SetIranyitoszam(ByRef sIranyitoszam As String) As String

		On Error GoTo SetIranyitoszam_error

		SetIranyitoszam = ""

		If Relacio = "K" Then
			SetIranyitoszam = oCimzett.SetIranyitoszam(sIranyitoszam)
			Exit Function
		End If

		SetIranyitoszam = oCimzett.SetIranyitoszam(sIranyitoszam)

		If SetIranyitoszam <> "" Then Exit Function
		Call SetViszonylat("T")

		Exit Function

SetIranyitoszam_error:

		Err.Raise(Err.Number, Err.Source, "SetIranyitoszam } " & Err.Description)
		Exit Function

	End Function

    ''' <summary>
    ''' Applies only to base services in group "A_11" whose AlapertKSzolgok include K_ENY, and
    ''' returns "" for all others. If K_PRI is not taken yet, the SzallMod becomes "F", and when
    ''' bKellElsobbsegi is True and that succeeds, K_PRI is added from ValaszthatoKSzolgok. With
    ''' False the SzallMod change still happens but nothing is added.
    ''' </summary>
    Private Function ElsobbsegiIgenybe(ByVal bKellElsobbsegi As Boolean) As String

		Dim sError As String = ""
        Dim sTemp As String = ""

        If clsPBFGlobal.gInCsoport("A_11", AlapSzolg.sSzolgId) AndAlso (AlapertKSzolgok.Eleme("K_ENY")) Then

            If Me.Item("K_PRI") Is Nothing = True Then
                sTemp = SetSzallMod("F")
                If sTemp <> "" Then
                Else
                    If bKellElsobbsegi Then
                        sTemp = UjKulonszolg(ValaszthatoKSzolgok.Item("K_PRI"))
                    End If
                End If

            Else
                sTemp = ""
            End If
            sError = sTemp
        End If

		ElsobbsegiIgenybe = sError

    End Function

    ''' <summary>
    ''' The suffix is "" without an oMegallapodas, "N" for an oMegallapodas for which
    ''' isMegallapodasTechnikai is True, and "S" for any other. Example: sFizMod "K" with a
    ''' non-technical oMegallapodas sends ",KS," to Feltetel.SetFizetesiMod.
    ''' </summary>
    Public Function SetFizetesiMod(ByVal sFizMod As String, ByRef oMegallapodas As ClsStr1.sclsMegallapodas) As String

        Dim sFM As String = ""

        If oMegallapodas Is Nothing = False Then
            sFM = "N"
            If (isMegallapodasTechnikai() = False) Then
                sFM = "S"
            End If
        End If

        If IgenybevettSzolg.Feltetel.SetFizetesiMod("," & sFizMod + sFM & ",") = True Then

			SetFizetesiMod = ""

		Else

            SetFizetesiMod = clsResManager.GetString(47)

        End If


	End Function

	''' <summary>
	''' True while K_INV is among the taken services. In that case SetSuly also accepts 0.
	''' </summary>
	Public Function isInverz() As Boolean
		isInverz = Not Me.Item("K_INV") Is Nothing
	End Function

	''' <summary>
	''' Zero is refused with GetString(68) unless isInverz is True. If Feltetel refuses the value,
	''' mdSuly keeps its earlier value and GetString(48) is filled with the limits, where a MinSuly
	''' of 0 is shown as 1. Example: MinSuly 0 and MaxSuly 2000 give the arguments 1 and 2000.
	''' </summary>
	Public Overridable Function SetSuly(ByRef dSuly As Decimal) As String

		On Error GoTo SetSuly_error

		Dim vlMin As Integer

        Dim pdErtek As Decimal = 0
        Dim pdJovairasIdo As Decimal = 0

        If dSuly = 0 AndAlso Not isInverz() Then
            Return (clsResManager.GetString(68))
        End If

        If IgenybevettSzolg.Feltetel.SetSuly(dSuly, pdErtek, pdJovairasIdo) Then
            mdSuly = dSuly
            SetSuly = ""
        Else
            vlMin = IgenybevettSzolg.Feltetel.MinSuly()
            If vlMin = 0 Then vlMin += 1
            SetSuly = String.Format(clsResManager.GetString(48), vlMin, IgenybevettSzolg.Feltetel.MaxSuly())
		End If

		Exit Function

SetSuly_error:

		Err.Raise(Err.Number, Err.Source, "SetSuly } " & Err.Description)
		Exit Function

	End Function

	''' <summary>
	''' Stores any value and always returns "". Example: a FizDij of 500 with 200 stored here ends
	''' at 300 in FizdijSzamitas, and with 700 stored it ends at 0.
	''' </summary>
	Public Function SetBermentosszeg(ByRef dOsszeg As Decimal) As String
		SetBermentosszeg = ""
		mdBermentOsszeg = dOsszeg
	End Function

	Public Function SetBMode(ByRef sBMode As String) As String

		If sBMode = "BermentEtikett" Or sBMode = "BermentBelyeg" Then
			msBMode = sBMode
			SetBMode = ""
		Else
			SetBMode = clsResManager.GetString(49)
		End If

	End Function

    Public Property bKulonszolgtorlesArazasbol() As Boolean
        Get
            Return mbKulonszolgTorlesArazasbol
        End Get
        Set(value As Boolean)
            mbKulonszolgTorlesArazasbol = value
        End Set
    End Property

    ''' <summary>
    ''' The base removal runs first, and the steps below run only when it returns "". Removing K_ENY
    ''' or K_UVT calls Feltetel.SetErtek(-1, ""). Removing K_FEL clears store_K_FEL unless
    ''' bKulonszolgtorlesArazasbol is set.
    ''' </summary>
    Public Overrides Function KulonszolgTorol(ByVal oKulonszolg As clsKulonszolg, Optional ByVal sParam As String = "") As String

        Dim vsKSZTorol As String

        vsKSZTorol = MyBase.KulonszolgTorol(oKulonszolg, sParam)

        If vsKSZTorol = "" Then
            If oKulonszolg.sKSzolgId = "K_ENY" Or oKulonszolg.sKSzolgId = "K_UVT" Then
                Call IgenybevettSzolg.Feltetel.SetErtek(-1, "")
            End If

            If oKulonszolg.sKSzolgId = "K_FEL" And Not bKulonszolgtorlesArazasbol Then
                store_K_FEL = ""
            End If
        End If


        Return vsKSZTorol

    End Function

    Public Sub RestoreK_FEL()

    End Sub


    ''' <summary>
    ''' The steps run in order: the base calculation, the VakokIrasa zeroing, moving base amounts,
    ''' FizSzummaDij, the Berment subtraction, and then the Dijhiteles zeroing with a second sum.
    ''' </summary>
    Public Overrides Function FizdijSzamitas(Optional ByVal vbPortohoz As Boolean = False) As String

		On Error GoTo FizdijSzamitas_error

		MyBase.FizdijSzamitas(vbPortohoz)

		Dim sError As String = ""
		Dim voTerKSz As clsKSZGeneral
		Dim voTorKSz As clsKSZGeneral
		Dim voSKZKszolg As clsKSZGeneral

		' This branch returns before FizSzummaDij and before the Berment subtraction.
		If mbVakokIrasa Then
			'Ha az eredmeny hivato segitett akkor a dijat lenullazzuk es kesz
			IgenybevettSzolg.FizAlapdij = 0
			For Each voIKSZ As clsIgKulonSzolg In IgenybevettKSzolgok.Values
				voIKSZ.FizDij = 0
			Next

			Exit Function
		End If
		voSKZKszolg = Nothing
		voSKZKszolg = Me.Item("K_SKZ")
		voTerKSz = Nothing
		voTerKSz = Me.Item("K_TER")
		voTorKSz = Nothing
		voTorKSz = Me.Item("K_TOR")

		'TERTOR alapdija nem szamit bele sem a csomag sem a level szolg-ba.
        If IgenybevettSzolg.AlapSzolg.sSzolgId = "A_121_CSG" Or IgenybevettSzolg.AlapSzolg.sSzolgId = "A_122_ECS" Or IgenybevettSzolg.AlapSzolg.sSzolgId = "A_123_EUP" Then
            If Not voTerKSz Is Nothing Then
                voTerKSz.dTERTORAlapdij = IgenybevettSzolg.FizAlapdij
                IgenybevettSzolg.FizAlapdij = 0
            End If

            If Not voTorKSz Is Nothing Then
                voTorKSz.dTERTORAlapdij = IgenybevettSzolg.FizAlapdij
                IgenybevettSzolg.FizAlapdij = 0
            End If
        End If

		'EMS alapdija nem tartalmazza a kisérö irat alapdíját.
		If IgenybevettSzolg.AlapSzolg.sSzolgId = "A_15_HIV" Then
			If Not voSKZKszolg Is Nothing Then
				IgenybevettSzolg.FizAlapdij = 0
			End If
		End If

		voTerKSz = Nothing
		voTorKSz = Nothing
		voSKZKszolg = Nothing

		FizSzummaDij()
		IgenybevettSzolg.FizDij = Math.Max(0, IgenybevettSzolg.FizDij - mdBermentOsszeg)

		' Zeroing here follows the Berment subtraction, and FizSzummaDij then sums the zeroed
		' amounts again. The subtraction above therefore has no lasting effect on this path.
		If msDijhitelesFelado <> "" Then
			IgenybevettSzolg.FizAlapdij = 0
			For Each voIKSZ As clsIgKulonSzolg In IgenybevettKSzolgok.Values
				voIKSZ.FizDij = 0
			Next
			FizSzummaDij()
		End If

		FizdijSzamitas = sError

		Exit Function

FizdijSzamitas_error:

		Err.Raise(Err.Number, Err.Source, "FizdijSzamitas } " & Err.Description)
		Exit Function

	End Function

	''' <summary>
	''' Fills msCimadat only while it is empty, with the same formula SetViszonylat uses. Once it is
	''' set, a later change of Relacio shows here only after SetViszonylat rebuilds it.
	''' </summary>
	Public Overridable Function Cimadatok() As String

		If msCimadat = "" Then
			Dim sCimadat As String = Relacio
			If sCimadat <> "K" Then sCimadat = MyBase.KezelesiMod & sCimadat
			msCimadat = sCimadat
            Cimadatok = sCimadat
        Else
			Cimadatok = msCimadat
		End If

    End Function

    ''' <summary>
    ''' Picks which value of the Cimzett's Orszag to pass to SetViszonylat. "A_121_CSG",
    ''' "A_122_ECS", "A_123_EUP", "A_125_HAR" and "A_125_HAI" use sCsomVszlt, "A_13_EMS" uses
    ''' sEMSVszlt, and all others use sLevVszlt. With no Orszag set it changes nothing and returns
    ''' "".
    ''' </summary>
    Friend Function ViszonylatMeghatarozas() As String

        Dim sError As String = ""

        If moCimzett.Orszag Is Nothing = False Then

            'Csak a kulemenybe tett termékek esetén állítsuk be a szerint!
            Select Case IgenybevettSzolg.AlapSzolg.sSzolgId
                Case "A_121_CSG", "A_122_ECS", "A_123_EUP", "A_125_HAR", "A_125_HAI"
                    sError = SetViszonylat(moCimzett.Orszag.sCsomVszlt)
                Case "A_13_EMS"
                    sError = SetViszonylat(moCimzett.Orszag.sEMSVszlt)
                Case Else
                    sError = SetViszonylat(moCimzett.Orszag.sLevVszlt)
            End Select

        End If

        ViszonylatMeghatarozas = sError

    End Function

    ''' <summary>
    ''' Kezdoertekadas is skipped for "A_173_EKP". A message from Kezdoertekadas is raised as error
    ''' 5005. That error jumps to Init_error, which raises it again with the type name put before
    ''' the text.
    ''' </summary>
    Friend Sub Init(ByVal sSzolgId As String, ByVal oKSZIgSzolg As clsKSZIgSzolg)

		On Error GoTo Init_error

		Dim sError As String = ""

		Call MyBase.Init(sSzolgId, oKSZIgSzolg)

		'Kezdoertekek beallitasa
		' 43394
		If IgenybevettSzolg.AlapSzolg.sSzolgId <> "A_173_EKP"  Then
			sError = Kezdoertekadas()
		End If

		If sError = "" Then
			Exit Sub
        Else
            Err.Raise(5005, , sError)
        End If

        Exit Sub

Init_error:

        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Init } " & Err.Description)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Resets msViszonylat, sets mlNyomottEtikett to 0 and mlDarab to 1, and then calls
    ''' SetSzallMod("F"), which also works out the relation. If SetSzallMod fails,
    ''' SetBMode("BermentEtikett") never runs.
    ''' </summary>
    Friend Function Kezdoertekadas() As String

		On Error GoTo Kezdoertekadas_error

		Dim sError As String = ""

		msViszonylat = ""

		mlNyomottEtikett = 0
		mlDarab = 1

		sError = SetSzallMod("F")

		If sError <> "" Then
			Kezdoertekadas = sError
			Exit Function
		End If

		'Távhívó esetén a normális feladás csak bermentoetikett alkalmazásával történhet.
		sError = SetBMode("BermentEtikett")

		If sError = "" Then
			Kezdoertekadas = ""
		Else
			Kezdoertekadas = sError
		End If

		Exit Function

Kezdoertekadas_error:

        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Kezdoertekadas } " & Err.Description)
        Exit Function

	End Function

	''' <summary>
	''' An accepted value is stored, and the result of ViszonylatMeghatarozas is returned. If
	''' Feltetel refuses the value, "F" returns GetString(50) and any other value returns
	''' GetString(51).
	''' </summary>
	Friend Function SetSzallMod(ByVal sSzallMod As String) As String

		If IgenybevettSzolg.Feltetel.SetSzallMod(sSzallMod) Then
			msSzallmod = sSzallMod
			SetSzallMod = ViszonylatMeghatarozas()
		Else
			If sSzallMod = "F" Then
                SetSzallMod = clsResManager.GetString(50)
            Else
                SetSzallMod = clsResManager.GetString(51)
            End If

        End If

    End Function

    ''' <summary>
    ''' Feltetel receives "1" or "0". If it accepts False, ClearVakokIrasa runs, which passes ""
    ''' rather than "0" to Feltetel. If Feltetel refuses, True reports the MinSuly and MaxSuly
    ''' limits through GetString(52), and False returns GetString(53).
    ''' </summary>
    Public Function SetVakokIrasa(ByRef bVakokIrasa As Boolean) As String

        If IgenybevettSzolg.Feltetel.SetVakIras(CType(IIf(bVakokIrasa, "1", "0"), String)) = True Then
            If bVakokIrasa = False Then
                ClearVakokIrasa()
            Else
                mbVakokIrasa = bVakokIrasa
            End If
            SetVakokIrasa = ""
        Else
            If bVakokIrasa = True Then
                SetVakokIrasa = String.Format(clsResManager.GetString(52), IgenybevettSzolg.Feltetel.MinSuly(), IgenybevettSzolg.Feltetel.MaxSuly())
            Else
                SetVakokIrasa = clsResManager.GetString(53)
            End If
        End If
    End Function

    Public Function ClearVakokIrasa() As String

        ClearVakokIrasa = ""
        IgenybevettSzolg.Feltetel.SetVakIras("")
        mbVakokIrasa = False


    End Function

    ''' <summary>
    ''' Sets "1" on Feltetel and then checks lSuly with SetSuly. The second check runs only if the
    ''' first succeeds. mbVakokIrasa is not changed. Either failure returns the same GetString(48)
    ''' message that SetSuly uses.
    ''' </summary>
    Public Function SetVakokIrasaIdeiglenesen(ByRef lSuly As Integer) As String

        ' This function sets value for Vak iras, but emptied after session is closed
        ' VakIras attribute is not modified

        Dim sReturn As String = ""

        With IgenybevettSzolg.Feltetel

            Dim bIras As Boolean = .SetVakIras("1")
            If bIras Then
                Dim dErtek As Decimal = 0
                bIras = .SetSuly(lSuly, dErtek, 0)
            End If

            If Not bIras Then
                sReturn = String.Format(clsResManager.GetString(48), .MinSuly, .MaxSuly)
            End If

            SetVakokIrasaIdeiglenesen = sReturn
        End With
    End Function

    Public Overridable Function EtikettDb() As Integer
		EtikettDb = mlNyomottEtikett
	End Function

	Public Overridable Function Mennyiseg() As Integer
		Mennyiseg = mlDarab
	End Function

    ''' <summary>
    ''' Returns each stored value as text, so Decimal values such as mdSuly and mdBermentOsszeg are
    ''' converted by VB. dtAlapdij and dtKedvezmenyNelkuliAlapdij both return Alapdij. Factors not
    ''' handled here go to the base class.
    ''' </summary>
    Public Overrides Function DijTenyezo(Optional ByVal eTenyezo As clsIgenybevettSzolg.EDijTenyezo = clsIgenybevettSzolg.EDijTenyezo.dtViszonylat) As String

        On Error GoTo DijTenyezo_error

        '>> Dijtenyozok kereses kulso hivasra

        Dim sErtek As String = ""

        Select Case eTenyezo
            Case clsIgenybevettSzolg.EDijTenyezo.dtViszonylat
                DijTenyezo = msViszonylat                              'Csak kuldemenynel ertelmezheto

            Case clsIgenybevettSzolg.EDijTenyezo.dtSuly
                DijTenyezo = mdSuly

            Case clsIgenybevettSzolg.EDijTenyezo.dtSzallMod
                DijTenyezo = msSzallmod

            Case clsIgenybevettSzolg.EDijTenyezo.dtAlapdij, clsIgenybevettSzolg.EDijTenyezo.dtKedvezmenyNelkuliAlapdij
                ' itt mar a kedv. nelkuli alapdijat adjuk vissza, a kedvezmenyhez szukseges feltételek
                ' vizsgalatat a Feltetelekben modositottuk. - 43410 - 2005.03.02.
                DijTenyezo = Me.IgenybevettSzolg.Alapdij

            Case clsIgenybevettSzolg.EDijTenyezo.dtTeljesDij
                DijTenyezo = TeljesDij


            Case clsIgenybevettSzolg.EDijTenyezo.dtVakIras
                DijTenyezo = CType(IIf(mbVakokIrasa, "1", "0"), String)

            Case clsIgenybevettSzolg.EDijTenyezo.dtEloreBermentOsszeg
                DijTenyezo = mdBermentOsszeg

            Case clsIgenybevettSzolg.EDijTenyezo.dtBermentMod
                DijTenyezo = msBMode

            Case clsIgenybevettSzolg.EDijTenyezo.dtKezbModja
                DijTenyezo = msKezbModja

            Case clsIgenybevettSzolg.EDijTenyezo.dtDijhitelesFelado
                DijTenyezo = msDijhitelesFelado

            Case clsIgenybevettSzolg.EDijTenyezo.dtPhElsztipus
                DijTenyezo = "PH"

            Case clsIgenybevettSzolg.EDijTenyezo.dtPhSorKivKezb
                DijTenyezo = moCimzett.Iranyitoszam.sSoronKKezb

            Case clsIgenybevettSzolg.EDijTenyezo.dtCimzettIrsz
                ' When sIranyitoszam is Nothing the function returns without assigning a result,
                ' so it returns Nothing.
                If moCimzett.sIranyitoszam Is Nothing Then Exit Function

                DijTenyezo = moCimzett.sIranyitoszam

            Case clsIgenybevettSzolg.EDijTenyezo.dtSulyHatarTomeges
                ' CInt rounds half to even, so an mdSuly of 2.5 is looked up as 2 and 3.5 as 4.
                DijTenyezo = SulyHatarTomeges(CInt(mdSuly))


            Case clsIgenybevettSzolg.EDijTenyezo.dtPostaiTermek
                ' PostaiTermek runs first so that the base class reads a PTermek that matches the
                ' current services.
                Call PostaiTermek()
                DijTenyezo = MyBase.DijTenyezo(eTenyezo)

            Case Else
                DijTenyezo = MyBase.DijTenyezo(eTenyezo)


        End Select

        Exit Function
DijTenyezo_error:

        Err.Raise(Err.Number, Err.Source, "DijTenyezo } " & Err.Description)
        Exit Function

    End Function

    ''' <summary>
    ''' Each taken service for which IsModulKulonszolg is True becomes an item such as
    ''' "&lt;1:&lt;Id:K_X&gt;&lt;Val:5&gt;&gt;". The index counts only these services. All ";"
    ''' characters, including any inside an id or a value, are removed from the joined text before
    ''' it is wrapped in "&lt;Modul:...&gt;". Returns "" when no service qualifies.
    ''' </summary>
    Public Function ModulAGS() As String

        ModulAGS = ""

        Dim voKSZ As clsIgKulonSzolg
        Dim lIndex As Integer = 0
        Dim voHalm As New ZallaZa.CommonLib.clsHalmaz
        Dim sHalm As String = ""

        voHalm.ELVALASZTO = ";"
        For Each voKSZ In MyBase.IgenybevettKSzolgok.Values
            If voKSZ.IsModulKulonszolg Then
                lIndex += 1
                sHalm = "<" & CStr(lIndex) & ":<Id:" & voKSZ.KulonSzolg.sKSzolgId & "><Val:" & voKSZ.sTartalmazottKSz & ">>"
                voHalm.HozzaAdStr(sHalm)
            End If
        Next

        If voHalm.Szamossaga > 0 Then
            ModulAGS = "<Modul:" & voHalm.ErtekStr.Replace(";", "") & ">"
        End If

    End Function

    ''' <summary>
    ''' The ElseIf chain is tested top to bottom and the first match decides sTermekId. An "A_13"
    ''' item that has K_ELL therefore gets "P_ELL". Example: an "A_11" item with KezelesiMod 2 and
    ''' K_AJN, but without K_ARU, K_ENY or K_BAJ, with Relacio "B", gets "P_ALV".
    ''' </summary>
    Friend Overrides Sub PostaiTermek()

		On Error GoTo PostaiTermek_error

		Dim sTermekId As String = ""

		If ZallaZa.DralaTo.clsPBFGlobal.gInCsoport("A_18", IgenybevettSzolg.AlapSzolg.sSzolgId) Then
			'Postai Vásárlási Karton
			sTermekId = "P_PVK"
        ElseIf (IgenybevettSzolg.AlapSzolg.sSzolgId = "A_171_BPP" Or IgenybevettSzolg.AlapSzolg.sSzolgId = "A_171_MEH" Or IgenybevettSzolg.AlapSzolg.sSzolgId = "A_171_VAS" Or IgenybevettSzolg.AlapSzolg.sSzolgId = "A_171_VAE" Or IgenybevettSzolg.AlapSzolg.sSzolgId = "A_171_EGY") Then
            'BPP
            If IgenybevettKSzolgok.Eleme("K_UVT") Then
                sTermekId = "P_BPA"
            Else
                sTermekId = "P_BPP"
            End If
        ElseIf (IgenybevettSzolg.AlapSzolg.sSzolgId = "A_196_STA") Then
            'STA
            If IgenybevettKSzolgok.Eleme("K_UVT") Then
                'STU
                sTermekId = "P_STU"
            Else
                sTermekId = "P_STA"

            End If

        ElseIf (IgenybevettSzolg.AlapSzolg.sSzolgId = "A_195_STP") Then
            'STA
            If IgenybevettKSzolgok.Eleme("K_UVT") Then
                'STU
                sTermekId = "P_SPU"
            Else
                sTermekId = "P_STP"

            End If
        ElseIf (IgenybevettSzolg.AlapSzolg.sSzolgId = "A_173_EKP") Then
            'ECSUP
            If IgenybevettKSzolgok.Eleme("K_UVT") Then
                'ECU
                sTermekId = "P_ECU"
            Else
                sTermekId = "P_ECE"

            End If
        ElseIf (IgenybevettSzolg.AlapSzolg.sSzolgId = "A_172_BPE" Or IgenybevettSzolg.AlapSzolg.sSzolgId = "A_172_EEG") Then
            'Bérmentes elsodleges postai expediált küldemény
            sTermekId = "P_BPE"
        ElseIf IgenybevettKSzolgok.Eleme("K_ELL") Then 'Ellenörzött küldemény
            sTermekId = "P_ELL"

        ElseIf clsPBFGlobal.gInCsoport("A_13", IgenybevettSzolg.AlapSzolg.sSzolgId) Then
            'A menetrend szerinti EMS küldemények valamelyike
            If Relacio = "B" Then
                sTermekId = "P_EMB"
            Else
                sTermekId = "P_EMK"
            End If

        ElseIf clsPBFGlobal.gInCsoport("A_12", IgenybevettSzolg.AlapSzolg.sSzolgId) Then
            'Tertivevenyes (ajanlott, nem helyezheto el) valamelyike
            If IgenybevettSzolg.AlapSzolg.sSzolgId = "A_123_EUP" Then
                sTermekId = "P_EUP"
            ElseIf KezelesiMod = 2 Then
                sTermekId = "P_CSG"
            ElseIf KezelesiMod = 3 Then
                sTermekId = "P_ERC"
            End If

        ElseIf (IgenybevettSzolg.AlapSzolg.sSzolgId = "A_196_STA") Then
            'STA
            If IgenybevettKSzolgok.Eleme("K_UVT") Then
                'STU
                sTermekId = "P_STU"
            Else
                sTermekId = "P_STA"

            End If

        ElseIf (IgenybevettSzolg.AlapSzolg.sSzolgId = "A_195_STP") Then
            'STA
            If IgenybevettKSzolgok.Eleme("K_UVT") Then
                'STU
                sTermekId = "P_SPU"
            Else
                sTermekId = "P_STP"

            End If
        ElseIf IgenybevettSzolg.AlapSzolg.sSzolgId = "A_191_PCS" Then
            'PCSELSO
            If IgenybevettKSzolgok.Eleme("K_UVT") Then
                'PCU
                sTermekId = "P_PCU"
            Else
                sTermekId = "P_PCS"
            End If
        ElseIf IgenybevettSzolg.AlapSzolg.sSzolgId = "A_192_KCS" Then
            'PCSELSO
            If IgenybevettKSzolgok.Eleme("K_UVT") Then
                'PCU
                sTermekId = "P_KEU"
            Else
                sTermekId = "P_KEC"
            End If
        ElseIf (IgenybevettSzolg.AlapSzolg.sSzolgId = "A_193_ECS") Then
            'ECSUP
            sTermekId = "P_ECS"
        ElseIf (IgenybevettSzolg.AlapSzolg.sSzolgId = "A_194_UCS") Then
            'ECSUP
            If IgenybevettKSzolgok.Eleme("K_UVT") Then
                'UCU
                sTermekId = "P_UCU"
            Else
                sTermekId = "P_UCS"
            End If
        ElseIf IgenybevettSzolg.AlapSzolg.sSzolgId = "A_811_ICP" Then
            'ICP
            sTermekId = "P_ICP"
        ElseIf clsPBFGlobal.gInCsoport("A_11", IgenybevettSzolg.AlapSzolg.sSzolgId) Or clsPBFGlobal.gInCsoport("A_15", IgenybevettSzolg.AlapSzolg.sSzolgId) Then
            'Flexpost?
            If IgenybevettSzolg.AlapSzolg.sSzolgId = "A_116_FLX" Then
                If IgenybevettKSzolgok.Eleme("K_PRI") Then
                    sTermekId = "P_FLE"
                Else
                    sTermekId = "P_FLN"
                End If
            ElseIf KezelesiMod = 1 Then
                'Arucimkes, Levelcimkes, Azonosított tárgy tartalmaz termékek esetén
                If IgenybevettKSzolgok.Eleme("K_ARU") Then
                    sTermekId = "P_KAR"
                Else
                    sTermekId = "P_LEV"
                End If
            ElseIf IgenybevettSzolg.AlapSzolg.sSzolgId = "A_112_MPK" Then
                sTermekId = "P_MPK"
            Else
                If IgenybevettKSzolgok.Eleme("K_ARU") Then
                    'Árucimkés tartalmazó termékek
                    If KezelesiMod = 3 Then
                        sTermekId = "P_TAR"
                    Else
                        sTermekId = "P_ARU"
                    End If

                ElseIf IgenybevettKSzolgok.Eleme("K_ENY") Then
                    'Elsöbbségi postai expediált küldeményt tartalmazó termék
                    If Relacio = "K" Then
                        sTermekId = "P_ENL"
                    Else
                        sTermekId = "P_ERL"
                    End If
                ElseIf IgenybevettKSzolgok.Eleme("K_BAJ") Then
                    sTermekId = "P_BAJ"
                ElseIf KezelesiMod = 2 Then
                    If IgenybevettKSzolgok.Eleme("K_KAJ") Then
                        'Kisajándék küldeményt tartalmazó termékek
                        sTermekId = "P_KAJ"

                    ElseIf IgenybevettKSzolgok.Eleme("K_AJN") Then
                        'Ajánlott küldeményt tartalmazó termékek
                        If Relacio = "K" Then
                            sTermekId = "P_ANL"
                        Else
                            sTermekId = "P_ALV"

                        End If
                    End If
                ElseIf KezelesiMod = 3 Then
                    'Tértivevényes küldeményt tartalmazó termékek
                    If IgenybevettKSzolgok.Eleme("K_AJN") Then
                        sTermekId = "P_TNL"
                    ElseIf IgenybevettKSzolgok.Eleme("K_ENY") Then
                        sTermekId = "P_ENL"
                    End If
                End If

            End If

        End If


        ' When no branch sets an id, PTermek keeps its earlier value.
        If sTermekId <> "" Then
            IgenybevettSzolg.PTermek = clsPBFGlobal.gcolPostaiTermekek(sTermekId)
        End If

        Exit Sub
PostaiTermek_error:

        Err.Raise(Err.Number, Err.Source, "PostaiTermek } " & Err.Description)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Replaces the count with vlMennyivel rather than adding to it.
    ''' </summary>
    Public Overridable Function EtikettNovel(ByVal vlMennyivel As Integer) As String
		mlNyomottEtikett = vlMennyivel
		EtikettNovel = ""
	End Function

	''' <summary>
	''' Any non-zero count makes the second DijKod path return "".
	''' </summary>
	Public Overridable Function EtikettSzamlal() As String
		mlNyomottEtikett = 1
		EtikettSzamlal = ""
	End Function

    ''' <summary>
    ''' Stores any value, including 0 or a negative number, and always returns "".
    ''' </summary>
    Public Overridable Function SetMennyiseg(ByVal vlDarab As Integer) As String

        Dim sError As String

        mlDarab = vlDarab

        sError = ""
        SetMennyiseg = sError

    End Function

    ''' <summary>
    ''' Applies only to "A_11" items whose AlapertKSzolgok include K_ENY. It keeps the SzallMod when
    ''' it is "L" in any case or when K_PRI is taken. Otherwise it calls SetSzallMod("") and
    ''' discards the result.
    ''' </summary>
    Private Sub ElsobbsegiErteklevelSzallMod()

        Dim voElsbbKsz As clsIgKulonSzolg

        'Incimir-2114
        If (clsPBFGlobal.gInCsoport("A_11", Me.AlapSzolg.sSzolgId)) AndAlso (Me.AlapertKSzolgok.Eleme("K_ENY")) Then
            voElsbbKsz = Me.Item("K_PRI")
            If UCase(Me.SzallMod) = "L" Or Not voElsbbKsz Is Nothing Then
                'Ha elsobbbseg, akkor jo az erteke
            Else
                SetSzallMod("")
            End If

        End If

    End Sub


    Public Function SetKezbModja(ByVal vsKezbModja As String) As String

        msKezbModja = vsKezbModja
        SetKezbModja = ""
    End Function

    ''' <summary>
    ''' A non-empty value makes FizdijSzamitas zero the amounts.
    ''' </summary>
    Friend Function SetDijhitelesFelado(ByVal vsDijhitelesFelado As String) As String
        msDijhitelesFelado = vsDijhitelesFelado
        SetDijhitelesFelado = ""
    End Function

    Friend Function SetDijhitelesFeladoNev(ByVal vsDijhitelesFeladoNev As String) As String
        msDijhitelesFeladoNev = vsDijhitelesFeladoNev
        SetDijhitelesFeladoNev = ""
    End Function

    Public ReadOnly Property Iranyitoszam() As ClsStr1.sclsIranyitoszam
        Get
            Iranyitoszam = oCimzett.Iranyitoszam
        End Get
    End Property

    Public ReadOnly Property Telepules As String
        Get
            Return moCimzett.Telepules
        End Get
    End Property

    Public ReadOnly Property ErtelmezettVakokIrasa As String
        Get
            Return Feltetel.ErtelmezettVakiras()
        End Get
    End Property

    ''' <summary>
    ''' K_ETV is never selectable here, whatever the base class returns.
    ''' </summary>
    Protected Overrides ReadOnly Property ValaszthatoKSzolg(ByVal oKulonszolg As clsKulonszolg) As Boolean
        Get
            ValaszthatoKSzolg = MyBase.ValaszthatoKSzolg(oKulonszolg)
            If oKulonszolg.sKSzolgId = "K_ETV" Then
                ValaszthatoKSzolg = False
            End If
        End Get
    End Property


    Protected Overrides ReadOnly Property IsCsereKizaras As Boolean
        Get
            IsCsereKizaras = False
        End Get
    End Property


    ''' <summary>
    ''' Splits the "sulyhatar" parameter of K_FEL at commas and decodes each part, returning the
    ''' first limit in list order that is at least dSuly. Example: limits decoding to 50, 100 and
    ''' 250 give 100 for 80, and 0 for 300 because no limit is large enough.
    ''' </summary>
    Private ReadOnly Property SulyHatarTomeges(ByVal dSuly As Integer) As Decimal

        Get

            SulyHatarTomeges = 0

            ' CIMIR-2161 - akkor is alkalmazandó, ha csak sulykód áll rendelkezésre ...

            Dim arSulyHatarok As String() = Split(clsPBFGlobal.GetSzolgParam("K_FEL", "", "sulyhatar"), ",")

            For Each sulyhatar In arSulyHatarok
                Dim existsZero As Boolean = False
                Dim dHatar As Decimal = ClsStr1.POB.clsPOBCoder.decodeDecimal(sulyhatar, existsZero)
                If dSuly <= dHatar Then
                    SulyHatarTomeges = dHatar
                    Exit For
                End If
            Next

        End Get

    End Property

    ''' <summary>
    ''' Returns the result of ElsobbsegiIgenybe(False). That still sets the SzallMod to "F" for
    ''' qualifying "A_11" items, but it never adds K_PRI.
    ''' </summary>
    Public Overrides Function Igenybeveheto() As String

        Igenybeveheto = ElsobbsegiIgenybe(False)
        If Igenybeveheto = "" Then
        End If

    End Function

    Public Overrides Function SetMegallapodasFuggoAdatok(ByVal oMegallapodas As ClsStr1.sclsMegallapodas) As String


        Try
            MyBase.SetMegallapodasFuggoAdatok(oMegallapodas)

            '#Feldolgozas benne van az Igenybevettszolgalatozaseban

        Catch ex As Exception
            ' The new exception takes ex.InnerException as its inner exception, not ex itself.
            ' When the base call succeeds, the function returns "".
            Throw New Exception(Me.GetType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & "} " & ex.Message, ex.InnerException)
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' Returns Nothing when the Feltetel call throws, so callers must test for Nothing before
    ''' reading the list, as SetOrszag does.
    ''' </summary>
    Public Overridable Function ErtelmezettValutanem(Optional ByVal sSzolgId As String = "") As List(Of ClsStr1.sclsValuta)
        Dim sReturn As List(Of ClsStr1.sclsValuta) = Nothing
        Try

            sReturn = IgenybevettSzolg.Feltetel.ErtelmezettValutanem(sSzolgId)

        Catch ex As Exception
            'Do nothing...
        End Try

        Return sReturn
    End Function

    ''' <summary>
    ''' Clears the Orszag on Feltetel before the query and sets the Cimzett's Orszag back afterwards
    ''' if it has one. A SzallMod cleared by ElsobbsegiErteklevelSzallMod is not restored.
    ''' </summary>
    Public Overridable Function ErtelmezettOrszagok() As List(Of ClsStr1.sclsOrszag)
        Dim voOrsz As List(Of ClsStr1.sclsOrszag)
        Dim bViszO As Boolean

        'Csak a hatarozatlan viszonylat feltételeit engedjük vizsgálni!
        'csak akkor állitsuk vissza, ha volt előtte, mert cmimben kell cimzett leadásakor IRSZ
        'MIELOTT ORSZ NINCS, AKKOR AZ EREDMENT ERTELMEZETT ORSZAGOK POB üres listát ad vissza '
        Call IgenybevettSzolg.Feltetel.SetOrszag("") 'Csak a hatarozatlan viszonylat feltételeit engedjük vizsgálni!

        ElsobbsegiErteklevelSzallMod() 'HE nem elsöbbségi, akkor eredetiben "" állitjuk

        'Lekérdezzük az megengedett országokat
        voOrsz = IgenybevettSzolg.Feltetel.ErtelmezettOrszagok()

        If GetCimzett.Orszag Is Nothing = False Then
            bViszO = IgenybevettSzolg.Feltetel.SetOrszag(GetCimzett.Orszag.sOrszId)
        End If
        Return voOrsz
    End Function

End Class
End Namespace
