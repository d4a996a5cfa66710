Imports System.Data.SQLite
Imports System.IO
Imports Cimiratkitolto.DataRepository
Imports Cimiratkitolto.Model
Imports ZallaZa
Imports ZallaZa.DralaTo
Imports ZallaZa.ImpErt

''' <summary>
''' Global.dat and the company's database (Teszt.dat), made from Cimiratkitolto.DataRepository's templates under the folder
''' that |DataDirectory| points at (adatbazisok), as the program keeps them.
''' </summary>
Public Class ZallaZaAdatbazis
    Implements IDisposable

    ''' <summary>
    ''' A folder named by a new Guid in "N" form, so each fixture instance works on its own
    ''' databases.
    ''' </summary>
    Public ReadOnly Mappa As String = Path.Combine(Path.GetTempPath(), "zz_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Globalis As String
    Public ReadOnly Lokalis As String

    ''' <summary>
    ''' Order matters here. The adatbazisok folder and the DataDirectory value must exist before
    ''' Fajl opens a connection through |DataDirectory|, and both databases must exist before the
    ''' session and the test data are written.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Mappa, "adatbazisok"))
        ' System.Data.SQLite expands |DataDirectory| in a connection string from this AppDomain
        ' value.
        AppDomain.CurrentDomain.SetData("DataDirectory", Mappa)
        Globalis = Fajl("Global.dat")
        Lokalis = Fajl("Teszt.dat")
        Dim oManager As New AdatbazisManager()
        ' Both databases are built from the repository templates on the paths that Fajl resolved.
        oManager.CreateNewGlobalDatabase(Globalis)
        oManager.CreateNewLocalDatabse(Lokalis, True)
        ' The same file name as Lokalis, and the same as the current user's AdatFajl set next.
        Config.Database.LocalDbFileName = "Teszt.dat"
        FelhasznaloEntity.AktualisFelhasznalo = New FelhasznaloEntity With {.Azonosito = "T1", .AdatFajl = "Teszt.dat", .UgyfelKod = "ABC"}
        ' A session is started and committed in the global database before any test data goes in.
        Using oUow As New UnitOfWorkGlobalDb()
            LockManager.Session = oUow.SessionRepo.SessionStart()
            oUow.Commit()
        End Using
        ' The service catalogue: a business parcel with three variants and bulky handling (K_TER).
        Sql(Globalis, "INSERT INTO sclsSzolgaltatas (sSzolgId, sNev, sRovNev, iKezelesiMod, sErtRelacio) VALUES ('A_175_UZL', 'Üzleti csomag', 'UZL', 2, 'B')")
        ' K_TER and K_ORZ belong to group A_175, the prefix of the service id, while K_TEP is
        ' filed under the full id A_175_UZL.
        Sql(Globalis, "INSERT INTO sclsKulonSzolg (sKSzolgId, sSzolgCsopKod, sNev, sKSzolgKod, sAlapKSzolg, sKizartKSzolgok, sErtRelacio, sCsereKSzolgok, sTartKSzolgok, sCimDijKisero) VALUES ('K_TER', 'A_175', 'Terjedelmes', 'TER', '', '', 'B', '', '', '1')")
        Sql(Globalis, "INSERT INTO sclsKulonSzolg (sKSzolgId, sSzolgCsopKod, sNev, sKSzolgKod, sAlapKSzolg, sKizartKSzolgok, sErtRelacio, sCsereKSzolgok, sTartKSzolgok, sCimDijKisero) VALUES ('K_ORZ', 'A_175', 'Őrzés', 'ORZ', '', '', 'B', '', '', '1')")
        ' The parcel-group extra K_TEP is charged from the extras' tariff.
        Sql(Globalis, "INSERT INTO sclsKulonSzolg (sKSzolgId, sSzolgCsopKod, sNev, sKSzolgKod, sAlapKSzolg, sKizartKSzolgok, sErtRelacio, sCsereKSzolgok, sTartKSzolgok, sCimDijKisero) VALUES ('K_TEP', 'A_175_UZL', 'TEP', 'TEP', '', '', 'B', '', '', '1')")
        ' Every variant offers the same three extras; @p0 fills both the id and the name.
        For Each sValtozat As String In {"V_UZL_1", "V_UZL_2", "V_UZL_3"}
            Sql(Globalis, "INSERT INTO sclsSzolgValtozat (sValtozatId, sNev, sSzolg, sAlapKSzolg, sValKSzolgok) VALUES (@p0, @p0, 'A_175_UZL', '', 'K_TER,K_ORZ,K_TEP')", sValtozat)
        Next
        ' Type PN with length 13 maps to A_175_UZL with kind CS. The import test reads
        ' "PNABC12345670", thirteen characters, as CS.
        Sql(Globalis, "INSERT INTO sclsTipusXSzolg (sKuldTipus, iHossz, sOrszKod, sSzolg, sEgysRakTip, sErtRelacio) VALUES ('PN', 13, '', 'A_175_UZL', 'CS', 'B')")
        ' The international services, one variant each, as clsNemzetkoziVarazslo builds them all; Austria, paid in euro.
        For Each sSzolg As String In {"A_121_CSG V_CSG_1", "A_122_ECS V_CSE_1", "A_13_EMS V_EMS_1", "A_123_EUP V_EUP_2", "A_125_HAR V_HAR_1", "A_125_HAI V_HAI_1"}
            Sql(Globalis, "INSERT INTO sclsSzolgaltatas (sSzolgId, sNev, sRovNev, iKezelesiMod, sErtRelacio) VALUES (@p0, @p0, @p0, 2, 'N')", sSzolg.Split(" "c)(0))
            ' @p0 fills the variant's service, and @p1 fills both its id and its name.
            Sql(Globalis, "INSERT INTO sclsSzolgValtozat (sValtozatId, sNev, sSzolg, sAlapKSzolg, sValKSzolgok) VALUES (@p1, @p1, @p0, '', @p2)", sSzolg.Split(" "c)(0), sSzolg.Split(" "c)(1), If(sSzolg.StartsWith("A_125_HAR"), "K_ENY", ""))
        Next
        ' A_125_HAR may take value declaration (K_ENY), priced by amount bands.
        Sql(Globalis, "INSERT INTO sclsKulonSzolg (sKSzolgId, sSzolgCsopKod, sNev, sKSzolgKod, sAlapKSzolg, sKizartKSzolgok, sErtRelacio, sCsereKSzolgok, sTartKSzolgok, sCimDijKisero) VALUES ('K_ENY', 'A_125', 'Értéknyilvánítás', 'ENY', '', '', 'K', '', '', '1')")
        ' The recipient country of the international tests, matched by CimzettOrszag = AT.
        Sql(Globalis, "INSERT INTO Orszagok (objectname, sOrszId, sNev, sCsomVszlt, bShengeni, sNevA) VALUES ('AT', 'AT', 'Ausztria', '1', 1, 'Austria')")
        Sql(Globalis, "INSERT INTO Valutak (objectname, sValutanemId, sNev, sTipus, sJel) VALUES ('EUR', 'EUR', 'Euró', 'V', '€')")
        ' The customer's agreement with its tariff and tracking-number range, loaded the way a
        ' customer file is.
        Using oUow As New UnitOfWorkLocalDb()
            ' The customer file that carries every reference-data version; each Verzio call adds
            ' one to TorzsadatVerziok.
            Dim oAdat As New IrasvedettAdatEntity With {.FajlNev = "teszt.ugyfelfajl", .BetoltesDatuma = Date.Now, .EloallitasDatuma = Date.Now, .LetoltesDatuma = Date.Now, .TorzsadatVerziok = New List(Of TorzsadatVerziokEntity)}
            ' This agreement version holds both the domestic agreement M1 and the international
            ' agreement N1, together with the tracking-number ranges.
            Dim oMegall As TorzsadatVerziokEntity = Verzio(oAdat, TorzsadatVerzioTipus.Megallapodas, "M1")
            oMegall.Megallapodasok.Add(New MegallapodasEntity With {.Azonosito = "M1", .TorzsadatVerzio = oMegall})
            oMegall.NemzetkoziMegallapodasok = New List(Of NemzetkoziMegallapodasEntity) From {New NemzetkoziMegallapodasEntity With {.Azonosito = "N1", .IsBarholFelveheto = True, .TorzsadatVerzio = oMegall}}
            ' Category 7 has exactly two numbers, 7001 and 7002, so the tracking-number test runs
            ' it dry on its third request.
            oMegall.Ragszamok.Add(New RagszamEntity With {.Kezdo = 7001, .Zaro = 7002, .ErvTol = oMegall.ErvTol, .ErvIg = oMegall.ErvIg, .Kategoria = 7, .TorzsadatVerzio = oMegall})
            ' Category 1 starts at 1000, the number the domestic save test expects for its first
            ' item.
            oMegall.Ragszamok.Add(New RagszamEntity With {.Kezdo = 1000, .Zaro = 1099, .ErvTol = oMegall.ErvTol, .ErvIg = oMegall.ErvIg, .Kategoria = 1, .TorzsadatVerzio = oMegall})
            ' Weight limits 1000,5000 with fees 1500,2500: 3000 g costs 2500 and 800 g costs 1500.
            Verzio(oAdat, TorzsadatVerzioTipus.AlapszolgDij, "M1").AlapszolgDijak.Add(New ClsStr1.sclsAlapszolgDij With {.sSzolg = "A_175_UZL", .sSulyhatarok = "1000,5000", .sDijak = "1500,2500"})
            With Verzio(oAdat, TorzsadatVerzioTipus.KulonszolgDij, "M1").KulonszolgDijak
                ' K_ORZ is free; K_TEP adds 300 to the base fee.
                .Add(New ClsStr1.sclsKulonszolgDij With {.sSzolg = "K_ORZ", .sDijak = "0"})
                .Add(New ClsStr1.sclsKulonszolgDij With {.sSzolg = "K_TEP", .sDijak = "300"})
            End With
            ' Bulky handling costs half the base fee.
            Verzio(oAdat, TorzsadatVerzioTipus.SzorzosDij, "M1").SzorzosDijak.Add(New ClsStr1.sclsSzorzosDij With {.sSzolg = "K_TER", .sSzorzando = "ALAPDIJ", .dSzorzo = 0.5D})
            ' An empty stepped-fee version, so that M1 has a version of each of the four fee types
            ' Inicializal reads by agreement.
            Verzio(oAdat, TorzsadatVerzioTipus.LepcsosDij, "M1")
            ' International agreement N1: the parcel A_121_CSG costs 9000 up to 1000 g, 12000 up to 5000 g; A_125_HAR 3000 and 4000 up to 2000 g.
            With Verzio(oAdat, TorzsadatVerzioTipus.AlapszolgDij, "N1").AlapszolgDijak
                ' Each row pairs its weight limits with its fees band by band.
                .Add(New ClsStr1.sclsAlapszolgDij With {.sSzolg = "A_121_CSG", .sSulyhatarok = "1000,5000", .sDijak = "9000,12000"})
                .Add(New ClsStr1.sclsAlapszolgDij With {.sSzolg = "A_125_HAR", .sSulyhatarok = "1000,2000", .sDijak = "3000,4000"})
            End With
            ' K_ENY costs 700 for an amount up to 50000 and 900 up to 100000.
            Verzio(oAdat, TorzsadatVerzioTipus.KulonszolgDij, "N1").KulonszolgDijak.Add(New ClsStr1.sclsKulonszolgDij With {.sSzolg = "K_ENY", .sOsszeghatarok = "50000,100000", .sDijak = "700,900"})
            ' N1 also gets empty multiplied and stepped versions, so it too has all four fee types
            ' Inicializal reads by agreement.
            For Each eTipus In {TorzsadatVerzioTipus.SzorzosDij, TorzsadatVerzioTipus.LepcsosDij}
                Verzio(oAdat, eTipus, "N1")
            Next
            ' Conditions: the parcel and its bulky handling (K_TER) may be taken domestically ("B"), A_121_CSG and A_125_HAR with K_ENY abroad ("K").
            With Verzio(oAdat, TorzsadatVerzioTipus.SzolgFelt, Nothing).SzolgFelt
                .Add(New ClsStr1.sclsSzolgFelt With {.sSzolg = "A_175_UZL", .sSzolgCsopKod = "", .sRelacio = "B", .sFKod1 = "def"})
                .Add(New ClsStr1.sclsSzolgFelt With {.sSzolg = "K_TER", .sSzolgCsopKod = "A_175", .sRelacio = "B", .sFKod1 = "def"})
                .Add(New ClsStr1.sclsSzolgFelt With {.sSzolg = "K_ORZ", .sSzolgCsopKod = "A_175", .sRelacio = "B", .sFKod1 = "def"})
                .Add(New ClsStr1.sclsSzolgFelt With {.sSzolg = "K_TEP", .sSzolgCsopKod = "A_175_UZL", .sRelacio = "B", .sFKod1 = "def"})
                .Add(New ClsStr1.sclsSzolgFelt With {.sSzolg = "A_121_CSG", .sSzolgCsopKod = "", .sRelacio = "K", .sOrszag = "", .sFKod1 = "def"})
                .Add(New ClsStr1.sclsSzolgFelt With {.sSzolg = "A_125_HAR", .sSzolgCsopKod = "", .sRelacio = "K", .sOrszag = "", .sFKod1 = "def"})
                .Add(New ClsStr1.sclsSzolgFelt With {.sSzolg = "K_ENY", .sSzolgCsopKod = "A_125", .sRelacio = "K", .sOrszag = "", .sFKod1 = "def"})
            End With
            With Verzio(oAdat, TorzsadatVerzioTipus.SzolgParam, Nothing).SzolgParams
                ' By the sclsSzolgParam key form, these rows are filed as "#A_175_UZL##orz_ido_HA"
                ' and "#K_ENY#A_175#sulytol_kotelezo".
                .Add(New ClsStr1.sclsSzolgParam With {.sSzolgId = "A_175_UZL", .sSzolgCsopKod = "", .sParNev = "orz_ido_HA", .sParErtek = "0,5"})
                .Add(New ClsStr1.sclsSzolgParam With {.sSzolgId = "K_ENY", .sSzolgCsopKod = "A_175", .sParNev = "sulytol_kotelezo", .sParErtek = "20000"})
            End With
            Verzio(oAdat, TorzsadatVerzioTipus.AfaKulcs, Nothing)
            ' The whole customer file, with every version and row added above, is stored and
            ' committed in one unit of work.
            oUow.IrasvedettAdatRepo.AddIrasvedettAdatToLocal(oAdat)
            oUow.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Every version is valid from yesterday until a year ahead, so lookups at Date.Now find it. It
    ''' starts with empty child lists, so callers can Add at once, and sMegallAzon Nothing leaves it
    ''' unbound to an agreement.
    ''' </summary>
    Private Shared Function Verzio(ByVal oAdat As IrasvedettAdatEntity, ByVal eTipus As TorzsadatVerzioTipus, ByVal sMegallAzon As String) As TorzsadatVerziokEntity
        Dim oVerzio As New TorzsadatVerziokEntity With {
            .Torzs = eTipus.ToString(), .Tipus = eTipus, .MegallAzon = sMegallAzon, .ErvTol = Date.Today.AddDays(-1), .ErvIg = Date.Today.AddYears(1),
            .Megallapodasok = New List(Of MegallapodasEntity), .Ragszamok = New List(Of RagszamEntity),
            .AlapszolgDijak = New List(Of ClsStr1.sclsAlapszolgDij), .KulonszolgDijak = New List(Of ClsStr1.sclsKulonszolgDij),
            .SzorzosDijak = New List(Of ClsStr1.sclsSzorzosDij), .LepcsosDijak = New List(Of ClsStr1.sclsLepcsosDij),
            .SzolgFelt = New List(Of ClsStr1.sclsSzolgFelt), .SzolgParams = New List(Of ClsStr1.sclsSzolgParam), .AfaKulcsok = New List(Of ClsStr1.sclsAFAKulcs)}
        ' Attached to oAdat before it is returned, so rows the caller adds later still travel with
        ' it.
        oAdat.TorzsadatVerziok.Add(oVerzio)
        Return oVerzio
    End Function

    ''' <summary>
    ''' The file SQLite opens for |DataDirectory|\adatbazisok\sNev, the form the code names it in.
    ''' </summary>
    Private Shared Function Fajl(ByVal sNev As String) As String
        ' Opening the connection creates an empty file and lets SQLite report the full path that
        ' |DataDirectory| resolves to. That empty file is then deleted, leaving only the path.
        Dim sFajl As String
        Using oConn As New SQLiteConnection("Data Source=|DataDirectory|\adatbazisok\" & sNev)
            oConn.Open()
            sFajl = oConn.FileName
        End Using
        File.Delete(sFajl)
        Return sFajl
    End Function

    Public Shared Sub Sql(ByVal sFajl As String, ByVal sSql As String, ParamArray aErtekek() As Object)
        Using oConn As New SQLiteConnection("Data Source=" & sFajl)
            Using oCmd As New SQLiteCommand(sSql, oConn)
                For i As Integer = 0 To aErtekek.Length - 1
                    oCmd.Parameters.AddWithValue("@p" & i, aErtekek(i))
                Next
                oConn.Open()
                oCmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Only IOException is swallowed, so a file still held open leaves the folder behind instead of
    ''' failing the run.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Mappa, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

''' <summary>
''' xUnit builds one ZallaZaAdatbazis for all test classes in this collection, shares it among them
''' and disposes it after the last. Tests in one collection do not run in parallel, so two tests
''' never use the shared databases and globals at once.
''' </summary>
<CollectionDefinition("ZallaZa")>
Public Class ZallaZaCollection
    Implements ICollectionFixture(Of ZallaZaAdatbazis)
End Class

<Collection("ZallaZa")>
Public Class ZallaZaTests

    Private ReadOnly moDb As ZallaZaAdatbazis

    ''' <summary>
    ''' xUnit passes in the shared fixture, whose constructor has already built both databases and
    ''' loaded the test data.
    ''' </summary>
    Public Sub New(ByVal oDb As ZallaZaAdatbazis)
        moDb = oDb
    End Sub

    <Fact>
    Public Sub Ragszam_ATartomanybolAdKiMajdElfogyvaVisszautasit()
        ' Lock returns an empty string on success. ReleaseLock runs in Finally, so a failed
        ' assertion cannot leave the lock held for later tests.
        Dim oLock As New clsSorszamLock()
        Try
            Assert.Equal("", oLock.Lock())
            ' The two numbers of category 7 come out in order, and the third request fails with
            ' message "55". The range is used up for the fixture's lifetime, so this can pass only
            ' once per run.
            Assert.Equal(7001, oLock.AktualisSorszamElhasznal(7))
            Assert.Equal(7002, oLock.AktualisSorszamElhasznal(7))
            Assert.Equal("55", Assert.Throws(Of Exception)(Function() oLock.AktualisSorszamElhasznal(7)).Message)
        Finally
            oLock.ReleaseLock()
        End Try
        ' Once used up, the range is no longer reported as active.
        Using oUow As New UnitOfWorkLocalDb()
            Assert.Null(oUow.Ragszamok.GetAktivRagszam(7))
        End Using
    End Sub

    <Fact>
    Public Sub ImpErt_RosszEllenorzoSzamotJelez()
        Using oUow As New UnitOfWorkLocalDb()
            ' The tariff and the type table must be loaded before ids are checked, so this test
            ' initialises them itself.
            Assert.Equal("", Inicializal(oUow.JegyzekRepo))
        End Using
        Dim oImpErt As New clsImpErt()
        ' Changing only the last digit turns a valid id into a check-digit error, and the unknown
        ' prefix QQ is also an error.
        Assert.Equal("CS", Assert.IsType(Of clsLeolvasottTeteles)(oImpErt.KiertekelAzon("PNABC12345670")).sTipus)
        Dim oHiba = Assert.IsType(Of clsLeolvasottHiba)(oImpErt.KiertekelAzon("PNABC12345671"))
        Assert.Equal("Hibás azonosító! (CDV)", oHiba.sHibaSzoveg)
        Assert.IsType(Of clsLeolvasottHiba)(oImpErt.KiertekelAzon("QQABC12345670"))
    End Sub

    ''' <summary>
    ''' The engine's tariff from the agreement and the reference data, as Feladojegyzek.LoadDalvorixJegyzek
    ''' hands it to clsPBFGlobal.Initialize.
    ''' </summary>
    Private Shared Function Inicializal(ByVal oRepo As IFeladojegyzekRepository, Optional ByVal sMegall As String = "M1", Optional ByVal oModosit As Action(Of ClsStr1.POB.clsInitData) = Nothing) As String
        ' One moment, dMa, is used for every lookup, so all lists come from the same validity
        ' instant. The four fee lists are filtered by agreement sMegall, conditions, parameters
        ' and VAT rates are not, and the postcode list is left empty.
        Dim oAlap As IAlapAdatRepository = New UnitOfWorkGlobalDb().Alapadatok
        Dim dMa As Date = Date.Now
        Dim oInitData As New ClsStr1.POB.clsInitData With {
            .listAlapszolgDij = oRepo.GetErvenyesDijTorzs(Of ClsStr1.sclsAlapszolgDij)(TorzsadatVerzioTipus.AlapszolgDij, dMa, sMegall),
            .listBOFelsorolasok = oAlap.ListsclsBOFelsorolasok(),
            .listIranyitoszam = New List(Of ClsStr1.sclsIranyitoszam), .listKorzetszam = oAlap.ListKorzetSzam(),
            .listKulonSzolg = oAlap.ListsclsKulonSzolg(),
            .listKulonszolgDij = oRepo.GetErvenyesDijTorzs(Of ClsStr1.sclsKulonszolgDij)(TorzsadatVerzioTipus.KulonszolgDij, dMa, sMegall),
            .listSzorzosDij = oRepo.GetErvenyesDijTorzs(Of ClsStr1.sclsSzorzosDij)(TorzsadatVerzioTipus.SzorzosDij, dMa, sMegall),
            .listLepcsosDij = oRepo.GetErvenyesDijTorzs(Of ClsStr1.sclsLepcsosDij)(TorzsadatVerzioTipus.LepcsosDij, dMa, sMegall),
            .listPostaiTermek = oAlap.ListsclsPostaiTermek(), .listSzolgaltatas = oAlap.ListsclsSzolgaltatas(),
            .listSzolgFelt = oRepo.GetErvenyesDijTorzs(Of ClsStr1.sclsSzolgFelt)(TorzsadatVerzioTipus.SzolgFelt, dMa),
            .listSzolgParam = oRepo.GetErvenyesDijTorzs(Of ClsStr1.sclsSzolgParam)(TorzsadatVerzioTipus.SzolgParam, dMa),
            .listSzolgValtozat = oAlap.ListsclsSzolgValtozat(), .listTipusXSzolg = oAlap.ListsclsTipusXSzolg(),
            .listIdoablak = oAlap.ListsclsIdoablakok(), .listHulladek = oAlap.ListsclsHulladekok(),
            .listOrszag = oAlap.ListsclsOrszagok(), .listValuta = oAlap.ListsclsValutak(), .listValasztas = oAlap.ListsclsValasztasok(),
            .sPHDijTipus = "PH", .listAFAKulcs = oRepo.GetErvenyesDijTorzs(Of ClsStr1.sclsAFAKulcs)(TorzsadatVerzioTipus.AfaKulcs, dMa)}
        ' The hook edits the data after the lists are read and before Initialize, so a test can
        ' add rows without touching the databases.
        If oModosit IsNot Nothing Then oModosit(oInitData)
        ' The tests expect Initialize to return an empty string on success and the error text
        ' otherwise.
        Return clsPBFGlobal.Initialize(True, oInitData, New List(Of MeretBeallitas))
    End Function

    ''' <summary>
    ''' A new list of agreement M1, stored, and its wizard for a new parcel to Kiss Anna, as
    ''' clsDALVORIXJegyzek.UjKuldemeny hands it out, with the address step done.
    ''' </summary>
    Private Shared Function BelfoldiVarazslo(ByVal oUow As UnitOfWorkLocalDb, Optional ByRef oJegyzek As clsDALVORIXJegyzek = Nothing) As clsDALVORIXVarazslo
        ' M1 counts as active now only because its version runs from yesterday until a year ahead.
        Dim oMegallapodas = oUow.JegyzekRepo.ListAktivMegallapodasok(Date.Now).First(Function(m) m.Azonosito = "M1")
        Dim oJegyzekE As New FeladojegyzekEntity With {.Nev = "Teszt", .Nyitas = Date.Now, .Feladas = Date.Now, .Allapot = FeladojegyzekAllapot.Nyitott,
            .MegallapodasId = oMegallapodas.Id, .Megallapodas = oMegallapodas, .FeladoIranyitoszam = "1011"}
        ' The list is saved and committed before it is wrapped in clsDALVORIXJegyzek and asked for
        ' a new item.
        oUow.JegyzekRepo.AddJegyzek(oJegyzekE)
        oUow.Commit()
        oJegyzek = New clsDALVORIXJegyzek(oJegyzekE, oUow.JegyzekRepo)
        Dim oVarazslo As clsDALVORIXVarazslo = oJegyzek.UjKuldemeny(False)
        oVarazslo.Reset(False)
        Dim oCim As New clsSzallitmanyCimadat With {.sNev = "Kiss Anna", .sIrsz = "1011", .sTelepules = "Budapest", .sKozteruletNev = "Fő",
            .sKozteruletJelleg = "utca", .sHazszam = "1", .sKezbesitesHelye = "HA"}
        Dim bUj As Boolean = False
        ' PreSetCimadat comes before SetCimadat, with the same address and the same bUj; either
        ' one returning text fails the test.
        Assert.Equal("", oVarazslo.PreSetCimadat(oCim, bUj))
        Assert.Equal("", oVarazslo.SetCimadat(oCim, bUj))
        Return oVarazslo
    End Function

    <Fact>
    Public Sub BelfoldiDij_SulyhatarSzerintiAlapdijEsKulonszolgDij_ModositasUtanIs()
        Using oUow As New UnitOfWorkLocalDb()
            Assert.Equal("", Inicializal(oUow.JegyzekRepo))
            Dim oJegyzek As clsDALVORIXJegyzek = Nothing
            Dim oVarazslo As clsDALVORIXVarazslo = BelfoldiVarazslo(oUow, oJegyzek)
            ' 3000 g falls between the limits 1000 and 5000, so the base fee is 2500. K_TER adds
            ' 0.5 × 2500 = 1250, giving 3750.
            Dim oKuld As New KuldemenyEntity With {.CimzettNev = "Kiss Anna", .CimzettIrsz = "1011", .Suly = 3000, .KezbHely = "HA", .OrzIdo = "0"}
            oKuld.Kulonszolgaltatasok.Add("K_TER")
            Dim iImport As Integer = 0
            Assert.Equal("", oVarazslo.SetKuldemenyAdatok(oKuld, iImport))
            Assert.Equal(2500D, oKuld.AlapDij)
            Assert.Equal(2500D + 1250D, oKuld.FizDij)
            ' Saved with the next tracking number of the domestic range, then made lighter.
            Assert.Equal("", oVarazslo.Lezar("", 0, False, False, False))
            Dim oMentett As KuldemenyEntity = oJegyzek.oUtoljaraVarazsoltEntitas
            Assert.Equal(1000L, oMentett.Ragszam)
            ' The saved item is reopened and set to 800 g, at or under 1000, so the base fee is
            ' 1500 and K_TER follows at 750.
            oVarazslo = oJegyzek.KuldemenyModositas(oMentett, False)
            oMentett.Suly = 800
            Assert.Equal("", oVarazslo.SetKuldemenyAdatok(oMentett, iImport))
            Assert.Equal(1500D, oMentett.AlapDij)
            Assert.Equal(1500D + 750D, oMentett.FizDij)
        End Using
    End Sub

    ''' <summary>
    ''' An extra whose id lacks the K_ prefix is reported, and the rest of the catalogue still loads.
    ''' </summary>
    <Fact>
    Public Sub Inicializal_RosszKulonszolgAzonositoMellettIsBetolt()
        Using oUow As New UnitOfWorkLocalDb()
            ' A sclsKulonSzolg whose id starts with X_ instead of K_ is added to the catalogue.
            ' The message begins with a line break and names the extra by its sNev.
            Dim sHiba As String = Inicializal(oUow.JegyzekRepo, "M1", Sub(d) d.listKulonSzolg = d.listKulonSzolg.Concat(
                {New ClsStr1.sclsKulonSzolg With {.sKSzolgId = "X_TER", .sSzolgCsopKod = "A_175", .sNev = "Rossz"}}).ToList())
            Assert.Equal(vbCrLf & "A(z) Rossz különszolgáltatás azonosítója nem megfelelő!", sHiba)
        End Using
    End Sub

    ''' <summary>
    ''' A domestic parcel whose variant also offers an extra for abroad only (K_KUL) and one whose
    ''' default is that extra (K_FUG): both are left out of the selectable list.
    ''' </summary>
    <Fact>
    Public Sub BelfoldiValaszthato_KulfoldiAlapertelmezettuKulonszolgKimarad()
        Using oUow As New UnitOfWorkLocalDb()
            ' K_KUL is for abroad only (K). K_FUG is domestic (B) but has K_KUL as its default
            ' extra and its own condition row. Both are appended to the variants of A_175_UZL and
            ' given zero fees.
            Assert.Equal("", Inicializal(oUow.JegyzekRepo, "M1", Sub(d)
                d.listKulonSzolg = d.listKulonSzolg.Concat({
                    New ClsStr1.sclsKulonSzolg With {.sKSzolgId = "K_KUL", .sSzolgCsopKod = "A_175", .sNev = "K_KUL", .sAlapKSzolg = "", .sErtRelacio = "K"},
                    New ClsStr1.sclsKulonSzolg With {.sKSzolgId = "K_FUG", .sSzolgCsopKod = "A_175", .sNev = "K_FUG", .sAlapKSzolg = "K_KUL", .sErtRelacio = "B"}}).ToList()
                d.listKulonszolgDij = d.listKulonszolgDij.Concat({New ClsStr1.sclsKulonszolgDij With {.sSzolg = "K_KUL", .sDijak = "0"},
                    New ClsStr1.sclsKulonszolgDij With {.sSzolg = "K_FUG", .sDijak = "0"}}).ToList()
                d.listSzolgFelt = d.listSzolgFelt.Concat({New ClsStr1.sclsSzolgFelt With {.sSzolg = "K_FUG", .sSzolgCsopKod = "A_175", .sRelacio = "B", .sFKod1 = "def"}}).ToList()
                ' New variant objects are built rather than changing the ones the repository
                ' returned.
                d.listSzolgValtozat = d.listSzolgValtozat.Select(Function(v) New ClsStr1.sclsSzolgValtozat With {.sValtozatId = v.sValtozatId, .sNev = v.sNev,
                    .sSzolg = v.sSzolg, .sAlapKSzolg = v.sAlapKSzolg, .sValKSzolgok = If(v.sSzolg = "A_175_UZL", v.sValKSzolgok & ",K_KUL,K_FUG", v.sValKSzolgok)}).ToList()
            End Sub))
            Dim oVarazslo As clsDALVORIXVarazslo = BelfoldiVarazslo(oUow)
            Dim oKuld As New KuldemenyEntity With {.CimzettNev = "Kiss Anna", .CimzettIrsz = "1011", .Suly = 3000, .KezbHely = "HA", .OrzIdo = "0"}
            oKuld.Kulonszolgaltatasok.Add("K_TER")
            Dim iImport As Integer = 0
            Assert.Equal("", oVarazslo.SetKuldemenyAdatok(oKuld, iImport))
            ' Asked after the item data is set, with the same iImport.
            Dim listValaszthato As List(Of String) = oVarazslo.ValaszthatoKulonszolgok(iImport)
            Assert.Contains("K_TER", listValaszthato)
            Assert.DoesNotContain("K_KUL", listValaszthato)
            Assert.DoesNotContain("K_FUG", listValaszthato)
        End Using
    End Sub

    <Fact>
    Public Sub BelfoldiDij_TEPKulonszolgDijFelszamitva()
        Using oUow As New UnitOfWorkLocalDb()
            Assert.Equal("", Inicializal(oUow.JegyzekRepo))
            Dim oVarazslo As clsDALVORIXVarazslo = BelfoldiVarazslo(oUow)
            ' 3000 g gives the 2500 base fee, and K_TEP adds its flat 300, for 2800 in all.
            Dim oKuld As New KuldemenyEntity With {.CimzettNev = "Kiss Anna", .CimzettIrsz = "1011", .Suly = 3000, .KezbHely = "HA", .OrzIdo = "0"}
            oKuld.Kulonszolgaltatasok.Add("K_TEP")
            Dim iImport As Integer = 0
            Assert.Equal("", oVarazslo.SetKuldemenyAdatok(oKuld, iImport))
            Assert.Equal(2500D + 300D, oKuld.FizDij)
        End Using
    End Sub

    ''' <summary>Extra fee rows for 1, 10 and 100 pieces: a request for 50 pieces takes the row for 10.</summary>
    <Fact>
    Public Sub KulonszolgDij_ALegnagyobbBeleferoMennyisegSora()
        Using oUow As New UnitOfWorkLocalDb()
            Assert.Equal("", Inicializal(oUow.JegyzekRepo, "M1", Sub(d) d.listKulonszolgDij = d.listKulonszolgDij.Concat({
                New ClsStr1.sclsKulonszolgDij With {.sSzolg = "K_MNY", .sMenny = "1", .sDijak = "300"},
                New ClsStr1.sclsKulonszolgDij With {.sSzolg = "K_MNY", .sMenny = "10", .sDijak = "200"},
                New ClsStr1.sclsKulonszolgDij With {.sSzolg = "K_MNY", .sMenny = "100", .sDijak = "100"}}).ToList()))
            Dim dDij As Decimal
            ' Called directly on the engine with no item; True means a row matched and dDij holds
            ' its fee. GetKey keeps sMenny, so the three rows stay apart.
            Assert.True(clsPBFGlobal.KulonszolgDij(Nothing, New ClsStr1.sclsKulonszolgDij With {.sSzolg = "K_MNY", .sMenny = "50"}, dDij))
            Assert.Equal(200D, dDij)
        End Using
    End Sub

    ''' <summary>A new international list of agreement N1 and its wizard for a new item of the given type.</summary>
    Private Shared Function NemzetkoziVarazslo(ByVal oUow As UnitOfWorkLocalDb, ByVal eTipus As clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus) As clsNemzetkoziVarazslo
        ' Unlike the domestic helper, this one does not store the list entity before making the
        ' wizard.
        Dim oMegallapodas = oUow.NemzetkoziJegyzekRepo.ListAktivMegallapodasok(Date.Now).First(Function(m) m.Azonosito = "N1")
        Dim oJegyzekE As New NemzetkoziFeladojegyzekEntity With {.Nev = "Teszt", .Nyitas = Date.Now, .Feladas = Date.Now,
            .MegallapodasId = oMegallapodas.Id, .Megallapodas = oMegallapodas, .FeladoIranyitoszam = "1011"}
        Dim oVarazslo As clsNemzetkoziVarazslo = New clsNemzetkoziJegyzek(oJegyzekE, oUow.NemzetkoziJegyzekRepo).UjKuldemeny()
        ' The item type is set before any item data, and both international tests rely on this.
        oVarazslo.SetKuldemenyTipus(eTipus)
        Return oVarazslo
    End Function

    <Fact>
    Public Sub NemzetkoziDij_SulyhatarSzerintiAlapdij()
        Using oUow As New UnitOfWorkLocalDb()
            ' Initialised with agreement N1, so only N1's fee rows are loaded.
            Assert.Equal("", Inicializal(oUow.JegyzekRepo, "N1"))
            Dim oVarazslo As clsNemzetkoziVarazslo = NemzetkoziVarazslo(oUow, clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.PostaCsomag)
            Dim oKuld As New NemzetkoziKuldemenyEntity With {.CimzettNev = "Anna Huber", .CimzettOrszag = "AT", .CimzettIrsz = "1010",
                .CimzettTelepules = "Wien", .CimzettCim = "Ring 1", .Suly = 3000}
            Dim iImport As Integer = 0
            Assert.Equal("", oVarazslo.SetKuldemenyAdatok(oKuld, iImport))
            ' 3000 g falls in the 5000 band of the A_121_CSG rows, which costs 12000. With no
            ' extras, the payable fee equals the base fee.
            Assert.Equal(12000D, oKuld.AlapDij)
            Assert.Equal(12000D, oKuld.FizDij)
        End Using
    End Sub

    <Fact>
    Public Sub NemzetkoziDij_ErteknyilvanitasDijSavSzerint()
        Using oUow As New UnitOfWorkLocalDb()
            Assert.Equal("", Inicializal(oUow.JegyzekRepo, "N1"))
            Dim oVarazslo As clsNemzetkoziVarazslo = NemzetkoziVarazslo(oUow, clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus.Talvotor)
            Dim oKuld As New NemzetkoziKuldemenyEntity With {.CimzettNev = "Anna Huber", .CimzettOrszag = "AT", .CimzettIrsz = "1010",
                .CimzettTelepules = "Wien", .CimzettCim = "Ring 1", .Suly = 500, .EnyOsszeg = 20000}
            oKuld.Kulonszolgaltatasok.Add("K_ENY")
            Dim iImport As Integer = 0
            Assert.Equal("", oVarazslo.SetKuldemenyAdatok(oKuld, iImport))
            ' 500 g falls in the first band of the A_125_HAR rows, which costs 3000. The declared
            ' 20000 is under 50000, so K_ENY adds 700.
            Assert.Equal(3000D, oKuld.AlapDij)
            Assert.Equal(3000D + 700D, oKuld.FizDij)
        End Using
    End Sub

End Class
