Namespace DralaTo
    ''' <summary>
    ''' Publikus konstansok
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsConst

        ''' <summary>Kétszeri kézbesítés különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzKetszeri As String = "K_2XK"
        ''' <summary>Alkalmi átvevő különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzAlkalmiAtvevo As String = "K_ALA"
        ''' <summary>Levélszekrénybe nem kézbesíthető különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzLevelszekrenybeNemKezb As String = "K_LNK"
        ''' <summary>Sajátkézbe különszolgáltatás szolgáltatás kód</summary>
        Public Const cKSzSajatKezbe As String = "K_SKZ"
        ''' <summary>Sajátkézbe különszolgáltatás díja szolgáltatáskód</summary>
        Public Const cKSzSajatKezbeDija As String = "D_SKZ"
        ''' <summary>Tértivevény vagy átvételi elismervény különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzTertiveveny As String = "K_TEV"
        ''' <summary>Időgarancia különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzIdogarancia As String = "K_IDO"
        ''' <summary>Elsőbbségi / gyorsított kézbesítés különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzPrioritas As String = "K_PRI"
        ''' <summary>Hivatalos irat különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzHivatalosIrat As String = "K_HIV"
        ''' <summary>Vámügynöki különszolgáltatás díja különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzVamugynokiDija As String = "D_VAU"
        ''' <summary>Vámügynöki különszolgáltatás különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzVamugynok As String = "K_VAU"
        ''' <summary>Vámközvetítési különszolgáltatás díja különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzVamkozvetitesiDija As String = "D_VAM"
        ''' <summary>Vámközvetítési különszolgáltatás különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzVamkozvetites As String = "K_VAM"
        ''' <summary>Címzett fizet különszolgáltatás díja különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzCimzetFizetDija As String = "D_BER"
        ''' <summary>Címzett fizet különszolgáltatás különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzCimzettFizet As String = "K_BER"
        ''' <summary>Ismételt házhoz kézbesítés különszolgáltatás díja különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzIsmeteltHazhozKezbesitesDija As String = "D_ISM"
        ''' <summary>Ismételt házhoz kézbesítés különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzIsmeteltHazhozKezbesites As String = "K_ISM"
        ''' <summary>Címzett kézbesítési rendelése különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzCimzettKezbRend As String = "K_KRC"
        ''' <summary>Utánküldés különszolgáltatás díja különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzUtankuldesDija As String = "D_UTN"
        ''' <summary>Utánküldés különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzUtankuldes As String = "K_UTN"
        ''' <summary>Visszakézbesítési különszolgáltatás díja különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzVisszakezbesitesDija As String = "D_VIK"
        ''' <summary>Visszakézbesítési különszolgáltatás szolgáltatáskód</summary>
        Public Const cKSzVisszakezbesites As String = "K_VIK"
        ''' <summary>
        ''' Törékeny küldemény különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzTorekeny As String = "K_TOR"
        ''' <summary>
        ''' Terjedelmes küldemény különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzTerjedelmes As String = "K_TER"
        ''' <summary>
        ''' Tételes kezelés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzTetelesKezeles As String = "K_TET"
        ''' <summary>
        ''' Szombati kézbesítés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzSzombati As String = "K_MSZ"
        ''' <summary>
        ''' Portó különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzPorto As String = "K_BER"
        ''' <summary>
        ''' Utánvételi különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzUtanvetel As String = "K_UVT"
        ''' <summary>
        ''' Egynapos kézbesítési idő különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzEgynapos As String = "K_IDO"
        ''' <summary>
        ''' Délutáni kézbesítés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzDelutani As String = "K_DU"
        ''' <summary>
        ''' É.Ért különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzEErt As String = "K_EFF"
        ''' <summary>
        ''' Értéknyilvánítás különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzErteknyilvanitas As String = "K_ENY"
        ''' <summary>
        ''' Fix napi kézbesítés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzFixNapKezbesites As String = "K_FNK"
        ''' <summary>
        ''' Ajánlott különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzAjanlott As String = "K_AJN"

        ''' <summary>
        ''' Constants that share a value cannot be told apart by any lookup on the code. cKSzPorto
        ''' and cKSzCimzettFizet are both "K_BER", cKSzEgynapos and cKSzIdogarancia are both
        ''' "K_IDO", cKSzSzombati and cKSzMunkaszunetiNapon are both "K_MSZ", and cKSzEErt and
        ''' cKSzFeladoElektronikusErtesitese are both "K_EFF". A check for one name also matches the
        ''' other, and changing only one value splits the pair.
        ''' </summary>
        Public Const cKSzMoKivuliUtszakasz As String = "K_NEU"
        ''' <summary>
        ''' B-ajánlott különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzBAjanlott As String = "K_BAJ"
        ''' <summary>
        ''' Őrzési idő különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzOrzesiIdo As String = "K_ORZ"
        ''' <summary>
        ''' Délutáni kézbesítés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzDelutaniKezbesites As String = "K_DU"
        ''' <summary>
        ''' Adminisztrációs különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzADMIN As String = "K_ADM"
        ''' <summary>
        ''' Kedvezményes üzleti különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzFAVORIT_Modul As String = "K_FAV"
        ''' <summary>
        ''' Bónusz modul különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzBONUSZ_Modul As String = "K_BON"
        ''' <summary>
        ''' Extra modul különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzEXTRA_Modul As String = "K_EXR"
        ''' <summary>
        ''' Garantált modul különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzGARANTALT_Modul As String = "K_GAR"
        ''' <summary>
        ''' Komfort modul különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzKOMFORT_Modul As String = "K_KOM"
        ''' <summary>
        ''' Egyedi kedvezmény különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzEgyediKedv As String = "K_EGY"

        ''' <summary>
        ''' Nem kézbesítési értesítés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzNemKezbesitesiErtesites As String = "K_NKE"

        ''' <summary>
        ''' Postai lezárás különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzPostaiLezaras As String = "K_LEZ"

        ''' <summary>
        ''' Küldeményhez kapott jóváhagyás ellenében átvehető második példány különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzMasodpeldany As String = "K_MP"

        ''' <summary>
        ''' Munkaszüneti napon kézbesítés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzMunkaszunetiNapon As String = "K_MSZ"

        ''' <summary>
        ''' Potlap kitöltési kötelezettség különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzPotlapKitoltes As String = "K_POT"

        ''' <summary>
        ''' Postaszolgálati különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzPostaszolgalati As String = "K_PSZ"

        ''' <summary>
        ''' Gyorsan romló küldemény különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzGyorsanRomlo As String = "K_ROM"

        ''' <summary>
        ''' Áruminta különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzAruminta As String = "K_ARU"

        ''' <summary>
        ''' Számlára telepítés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzSzamlaraTelepites As String = "K_TEL"

        ''' <summary>
        ''' Küldemény helyszíni felvétele különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzTelephelyiFelvetel As String = "K_TEP"

        ''' <summary>
        ''' Elektronikus tértivevény különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzETertiveveny As String = "K_ETV"

        ''' <summary>
        ''' Várakozási díj különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzVarakozasiDij As String = "K_VAR"

        ''' <summary>
        ''' Vámelőállítás különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzVamEleAllitas As String = "K_VEA"

        ''' <summary>
        ''' Vámáru nyilatkozat különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzVamarunyilatkozat As String = "K_VNY"

        ''' <summary>
        ''' Feldolgozottság mértéke különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzFeldolgozottsagMerteke As String = "K_FEL"

        ''' <summary>
        ''' Kézbesítési eltérés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzKezbesitesiElteres As String = "K_KRC"

        ''' <summary>
        ''' Elsőbbségi boríték különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzElsobbsegiBoritek As String = "K_BOR"

        ''' <summary>
        ''' Elsőbbségi bélyeg különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzElsobbsegiBelyeg As String = "K_BEL"
        ''' <summary>
        ''' M.E.H. különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzMeh As String = "K_MEH"
        ''' <summary>
        ''' Express különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzExpress As String = "K_EXP"
        ''' <summary>
        ''' Levélszekrénybe nem kézbesíthető különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzLevSzekrNemKezb As String = "K_LNK"
        ''' <summary>
        ''' Kétszeri kézbesítés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzKetszeriKezb As String = "K_2XK"

        ''' <summary>
        ''' More codes are repeated under two names: "K_KRC" (cKSzKezbesitesiElteres,
        ''' cKSzCimzettKezbRend), "K_TEP" (cKSzFelvetelHaznal, cKSzTelephelyiFelvetel), "K_DU"
        ''' (cKSzDelutani, cKSzDelutaniKezbesites), and also "K_LNK", "K_2XK" and "K_BAJ". The last
        ''' one appears as both cKSzBAjanlott and gKSzBAjanlott.
        ''' </summary>
        Public Const cKSzKAjanlott As String = "K_KAJ"
        ''' <summary>
        ''' B-ajánlott különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const gKSzBAjanlott As String = "K_BAJ"

        ''' <summary>
        ''' Díjkedvezményes különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzDijkedvezmenyes As String = "K_DIK"

        ''' <summary>
        ''' Ellátmánykísérő iratbontás különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzEllatmanykisero As String = "K_ELL"

        ''' <summary>
        ''' Feladó elektronikus értesítése különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzFeladoElektronikusErtesitese As String = "K_EFF"

        ''' <summary>
        ''' Címzett elektronikus értesítése különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzCimzettElektronikusErtesitese As String = "K_EFC"

        ''' <summary>
        ''' Zsilipes kézbesítés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzZsilipesKezbesites As String = "K_ZSK"

        ''' <summary>
        ''' Egyedi kezelés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzEgyediKezeles As String = "K_EKE"

        ''' <summary>
        ''' Extrakezelés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzExtrakezeles As String = "K_EXT"

        ''' <summary>
        ''' Könnyített kézbesítés különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzKonnyitettKezbesites As String = "K_KNY"

        ''' <summary>
        ''' Tételes áruátadás különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzTetelesAruAtadas As String = "K_AAT"

        ''' <summary>
        ''' Árúházi átadás különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzAruhaziAtadas As String = "K_AAA"

        ''' <summary>
        ''' Dokumentummenedzsment különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzDokumentumMenedzsment As String = "K_DOK"

        ''' <summary>
        ''' Felvétel használat különszolgáltatás szolgáltatáskód
        ''' </summary>
        Public Const cKSzFelvetelHaznal As String = "K_TEP"

        ''' <summary>
        ''' Extra-service codes are "K_" followed by a short mnemonic. Where a separate fee item
        ''' exists, it uses "D_" with the same suffix, for example K_SKZ and D_SKZ, or K_UTN and
        ''' D_UTN.
        ''' </summary>
        Public Const cKszRaklapCsere As String = "K_RLC"

        Public Const cKszEjszakaiKezbesites As String = "K_ESZ"

        ''' <summary>
        ''' This is the only extra-service code longer than six characters ("K_KEZBHELYE", 11
        ''' characters). Any fixed-width field that holds these codes must fit it.
        ''' </summary>
        Public Const cKSzKezbesitesHelye As String = "K_KEZBHELYE"

        Public Const cKSzIdoAblak As String = "K_IDA"

        Public Const cKSzHulladek As String = "K_HUL"

        Public Const cKSzInverzCsomag As String = "K_INV"

        Public Const cKSzRegisztralt As String = "K_REG"

        Public Const cKSzLehivasos As String = "K_LEH"

        Public Const cKSzFelKezbRendElter As String = "K_KRF"

        Public Const cKSzCserecsomag As String = "K_CSE"

        Public Const cKSzAlapcsomag As String = "K_CSA"

        ''' <summary>
        ''' Válaszlevelezőlap szolgáltatáskód
        ''' </summary>
        Public Const cSzValaszLevelezolap As String = "A_161_LLP"

        ''' <summary>
        ''' Válaszlevelező levél szolgáltatáskód
        ''' </summary>
        Public Const cSzValaszLevel As String = "A_161_LEV"

        ''' <summary>
        ''' Hivatalos irat szolgáltatáskód
        ''' </summary>
        Public Const cSzHivatalosIrat As String = "A_15_HIV"

        ''' <summary>
        ''' Start szolgáltatáskód
        ''' </summary>
        Public Const cSzStart As String = "A_196_STA"

        ''' <summary>
        ''' Start Plusz szolgáltatáskód
        ''' </summary>
        Public Const cSzStartPlusz As String = "A_195_STP"

        ''' <summary>
        ''' Pénzintézeti szolgáltatáskód
        ''' </summary>
        Public Const cSzPenzintezeti As String = "A_18_PVK"

        ''' <summary>
        ''' Postai startcsomag szolgáltatáskód
        ''' </summary>
        Public Const cSzPS As String = "A_174_PSP"

        ''' <summary>
        ''' Pénzes üzenetküldés szolgáltatáskód
        ''' </summary>
        Public Const cSzEUV As String = "A_173_EKP"

        ''' <summary>
        ''' DirektPlusz Economic szolgáltatáskód
        ''' </summary>
        Public Const cSzPBPEco As String = "A_172_BPE"

        ''' <summary>
        ''' DirektPlusz szolgáltatáskód
        ''' </summary>
        Public Const cSzPBPPlusz As String = "A_171_BPP"

        ''' <summary>
        ''' EMS szolgáltatáskód
        ''' </summary>
        Public Const cSzEms As String = "A_13_EMS"

        ''' <summary>
        ''' Talvotor szolgáltatáskód
        ''' </summary>
        Public Const cSzTalvotor As String = "A_125_HAR"

        ''' <summary>
        ''' Inverz Talvotor szolgáltatáskód
        ''' </summary>
        Public Const cSzInverzTalvotor As String = "A_125_HAI"

        ''' <summary>
        ''' Levél szolgáltatáskód
        ''' </summary>
        Public Const cSzLevel As String = "A_111_LEV"

        ''' <summary>
        ''' Egyszámlás céges reklám szolgáltatáskód
        ''' </summary>
        Public Const cSzEgyszCimzettReklam As String = "A_114_CRE"

        ''' <summary>
        ''' Inverz Csomag+ szolgáltatáskód
        ''' </summary>
        Public Const cSzInverzCsomagPlusz As String = "A_811_ICP"

        ''' <summary>
        ''' Csomag szolgáltatáskód
        ''' </summary>
        Public Const cSzCsomag As String = "A_121_CSG"

        ''' <summary>
        ''' Utánvételes belföldi postautalvány szolgáltatáskód
        ''' </summary>
        Public Const cSzUVBelfPostaUt As String = "A_2_UBP"

        ''' <summary>
        ''' Vevőkártyás céges reklám szolgáltatáskód
        ''' </summary>
        Public Const cSzKedvCimzettReklam As String = "A_114_KCR"

        ''' <summary>
        ''' Nemzetközi elsőbbségi csomag szolgáltatáskód
        ''' </summary>
        Public Const cSzNemzElsobbsegiCsomag As String = "A_122_ECS"

        ''' <summary>
        ''' Európa Plusz csomag szolgáltatáskód
        ''' </summary>
        Public Const cSzEuropaPluszCsomag As String = "A_123_EUP"

        ''' <summary>
        ''' Flexi level szolgáltatáskód
        ''' </summary>
        Public Const cSzFlexiLevel As String = "A_116_FLX"

        ''' <summary>
        ''' M.E.H. csomag szolgáltatáskód
        ''' </summary>
        Public Const cSzPBPMEH As String = "A_171_MEH"

        ''' <summary>
        ''' Vatera standard szolgáltatáskód
        ''' </summary>
        Public Const cSzPBPVateraStandard As String = "A_171_VAS"

        ''' <summary>
        ''' Vatera express szolgáltatáskód
        ''' </summary>
        Public Const cSzPBPVateraExpress As String = "A_171_VAE"

        ''' <summary>
        ''' Egyéb csomag szolgáltatáskód
        ''' </summary>
        ''' <remarks>DoCsomag szolgáltatáskód</remarks>
        Public Const cSzPBPEgyebCsomag As String = "A_171_EGY"
        ''' <summary>
        ''' This code is in group A_172 next to cSzPBPEco, not in A_171 with cSzPBPEgyebCsomag.
        ''' </summary>
        Public Const cSzPBPEEgyebCsomag As String = "A_172_EEG"

        ''' <summary>
        ''' PBP STARTCsomag szolgáltatáskód
        ''' </summary>
        Public Const cSzPSKuldemeny As String = "A_174_PSP"

        ''' <summary>
        ''' Üzleti csomag+ szolgáltatáskód
        ''' </summary>
        Public Const cSzUjUzletiCsomag As String = "A_175_UZL"

        ''' <summary>
        ''' Net csomag szolgáltatáskód
        ''' </summary>
        Public Const cSzNetCsomag As String = "A_176_NET"
        ''' <summary>
        ''' Same value as cSzDALVORIXNetCsomagKeszpenzes. cSzNetCsomag likewise equals cSzDALVORIXNetCsomag,
        ''' and cSzPS equals cSzPSKuldemeny ("A_174_PSP").
        ''' </summary>
        Public Const cSzKpNetCsomag As String = "A_176_NKP"

        ''' <summary>
        ''' Üzleti Level szolgáltatáskód
        ''' </summary>
        Public Const cSzUzletiLevel As String = "A_117_ULV"

        ''' <summary>
        ''' Kényelem csomag szolgáltatáskód
        ''' </summary>
        Public Const cSzKenyelemCsomag As String = "A_192_KCS"

        ''' <summary>
        ''' Egyedi csomag szolgáltatáskód
        ''' </summary>
        Public Const cSzEgyediCsomag As String = "A_193_ECS"

        ''' <summary>
        ''' Service codes are "A_", then a group number, then "_" and a three-letter suffix.
        ''' A_194_UCS falls under cCsopLakossagiCsomag4 and A_191_PCS falls under
        ''' cCsopLakossagiCsomag1.
        ''' </summary>
        Public Const cSzUzletiCsomag As String = "A_194_UCS"

        Public Const cSzPremiumCsomag As String = "A_191_PCS"

        ''' <summary>
        ''' Group codes are text prefixes of service codes at several depths: "A_1", "A_11" and
        ''' "A_111_LEV" nest inside each other. A prefix test against a short group also matches
        ''' every deeper one. For example, "A_1" matches "A_13_EMS", so the longer group has to be
        ''' tested first wherever the two must be told apart.
        ''' </summary>
        Public Const cCsopLevelPosta As String = "A_11"
        ''' <summary>
        ''' "A_19" covers A_191 to A_196. That includes cSzStart ("A_196_STA") and cSzStartPlusz
        ''' ("A_195_STP"), which have no numbered group of their own here.
        ''' </summary>
        Public Const cCsopLakossagiCsomag As String = "A_19"
        Public Const cCsopLakossagiCsomag1 As String = "A_191"
        Public Const cCsopLakossagiCsomag2 As String = "A_192"
        Public Const cCsopLakossagiCsomag3 As String = "A_193"
        Public Const cCsopLakossagiCsomag4 As String = "A_194"
        ''' <summary>
        ''' UV Készpénzátutalás megbízás szolgáltatáskód
        ''' </summary>
        Public Const cSzUVKeszpAtUtMegbiz As String = "A_2_UKM"

        ''' <summary>
        ''' cCsopEMS is the prefix of cSzEms, cCsopHivatalosIrat is the prefix of cSzHivatalosIrat,
        ''' and cCsopValaszKuldemeny ("A_16") covers both "A_161_" reply codes.
        ''' </summary>
        Public Const cCsopEMS As String = "A_13"
        Public Const cCsopPenzintKuld As String = "A_18"
        Public Const cCsopValaszKuldemeny As String = "A_16"
        Public Const cCsopHivatalosIrat As String = "A_15"
        ''' <summary>
        ''' "A_175" also lies inside cCsopPBP ("A_17"), as do the A_171, A_172, A_174 and A_176
        ''' codes.
        ''' </summary>
        Public Const cCsopUjUzletiCsomag As String = "A_175"

        ''' <summary>
        ''' Belföldi relációra használt konstans
        ''' </summary>
        ''' <remarks></remarks>
        Public Const cRelBelfold As String = "B"

        ''' <summary>
        ''' Külföldi relációra használt konstans
        ''' </summary>
        ''' <remarks></remarks>
        Public Const cRelKulfold As String = "K"

        ''' <summary>
        ''' Mindkét relációra használt konstans
        ''' </summary>
        ''' <remarks></remarks>
        Public Const cRelMinden As String = "M"

        ''' <summary>
        ''' Sztornózottnak megjelölésére használt konstans
        ''' </summary>
        ''' <remarks></remarks>
        Public Const cTorzsIgen As String = "1"

        ''' <summary>
        ''' Nem sztornózottnak megjelölésére használt konstans
        ''' </summary>
        ''' <remarks></remarks>
        Public Const cTorzsNem As String = "0"

        ''' <summary>
        ''' Single letters are reused across sets: "N" also appears in cKMGyNormal and
        ''' cMeretNemStandard, "L" in cSzallLegi, "H" in cViszonylatHelyi and cKezbHazhoz, "P" in
        ''' cKMGyHKbol and cKezbPostan, and "A" in cViszonylatAgglomeracios and cKezbAznap. A letter
        ''' only has meaning inside the field it belongs to.
        ''' </summary>
        Public Const cKIGyNormal As String = "N"
        Public Const cKIGySurgos As String = "S"
        Public Const cKIGyHOras As String = "L"

        Public Const cKMGyNormal As String = "N"
        Public Const cKMGyHKbol As String = "P"

        ''' <summary>
        ''' "A_1" is a prefix of every A_1x group above. "A_8" is a prefix of cCsopInverzCsomag
        ''' ("A_811") and therefore of cSzInverzCsomagPlusz.
        ''' </summary>
        Public Const cCsopKuldemeny As String = "A_1"
        Public Const cCsopEgyebKuldemeny As String = "A_8"

        Public Const cCsopCsomag As String = "A_12"
        Public Const cCsopInverzCsomag As String = "A_811"
        Public Const cCsopPBP As String = "A_17"

        ''' <summary>
        ''' These values are Int16, not text like the other codes. 1, 2 and 3 are the only values
        ''' defined here.
        ''' </summary>
        Public Const cKezModKozonseges As Int16 = 1
        Public Const cKezModKonyvelt As Int16 = 2
        Public Const cKezModTeteles As Int16 = 3

        ''' <summary>Belföldi küldemény értékkel ajánlása</summary>
        Public Const cParBErtekhErtcsom As String = "b_erth_ertcsom"
        ''' <summary>Külföldi küldemény értékkel ajánlása</summary>
        Public Const cParKErtekhErtcsom As String = "k_erth_ertcsom"
        ''' <summary>Tételes kezelés értékhatárának paramétere</summary>
        Public Const cParErtekhTeteles As String = "erth_teteles"

        ''' <summary>
        '''     Kimenő bizonylattípus kimenő adattovábbítási utasításra
        ''' </summary>
        ''' <remarks></remarks>
        Public Const cBizKAU As String = "KAU"

        '''<summary>
        '''     Kimenő bizonylattípus kimenő tömböt nem tartalmazó pénzeszközös utalványra
        '''</summary>
        Public Const cBizPUT As String = "PUT"

        ''' <summary>
        ''' Size is encoded here as "1"/"0". cMeretNemStandard uses "N" instead, so values from the
        ''' two encodings cannot be compared with each other.
        ''' </summary>
        Public Const cMeretSzabvanyos As String = "1"
        Public Const cMeretNemSzabvanyos As String = "0"

        Public Const cViszonylatHelyi As String = "H"
        Public Const cViszonylatTavolsagi As String = "T"
        Public Const cViszonylatAgglomeracios As String = "A"

        Public Const cSzallFeluleti As String = "F"
        Public Const cSzallLegi As String = "L"

        ''' <summary>
        ''' The value is the constant's own name as text, for example cBermentBelyeg is
        ''' "BermentBelyeg". Renaming the constant does not change any text already stored or
        ''' compared.
        ''' </summary>
        Public Const cBermentKeszpenz As String = "BermentKeszpenz"
        Public Const cBermentBelyeg As String = "BermentBelyeg"
        Public Const cBermentEtikett As String = "BermentEtikett"


        ''' <summary>
        ''' Each parcel type has a separate "P_" code for its cash-on-delivery variant, placed next
        ''' to it, such as P_STA / P_STU and P_PCS / P_PCU. A new parcel type needs both codes.
        ''' </summary>
        Public Const cPTSTARTCsomag = "P_STA"
        Public Const cPTUtanvetelesSTARTCsomag = "P_STU"
        Public Const cPTSTARTPlusszCsomag = "P_STP"
        Public Const cPTUtanvetelesSTARTPlusszCsomag = "P_SPU"

        Public Const cPTPremiumCsomag = "P_PCS"
        Public Const cPTUtanvetelesPremiumCsomag = "P_PCU"

        Public Const cPTKenyelemCsomag = "P_KEC"
        Public Const cPTUtanvetelesKenyelemCsomag = "P_KEU"

        Public Const cPTUzletiCsomag = "P_UCS"
        Public Const cPTUtanvetelesUzletiCsomag = "P_UCU"

        Public Const cPTEgyedilegKezeltCsomag = "P_ECS"
        Public Const cPTInverzCsomagPlusz = "P_ICP"
        Public Const cPTPBPPlussz = "P_BPP"
        Public Const cPTPBPArufizetesesPlussz = "P_BPA"
        Public Const cPTPBPEconomic = "P_BPE"


        Public Const cPTBEMS = "P_EMB"
        Public Const cPTKEMS = "P_EMK"
        Public Const cPTKerCsomag = "P_KCS"
        Public Const cPTKerCsomagUV = "P_KCA"
        Public Const cPTUtanvetelesPSKuldemeny = "P_PSU"
        Public Const cPTPSKuldemeny = "P_PSP"
        Public Const cPTEllatmanykiseroLevel = "P_ELL"
        Public Const cPTEKPCsomag = "P_ECE"
        Public Const cPTArufizEKPCsomag = "P_ECU"
        Public Const cPTMiniPakk = "P_MPK"
        Public Const cPTAjanlottLevel = "P_ALV"
        Public Const cPTBAjanlottLevel = "P_BAJ"
        Public Const cPTErteklevel = "P_ERL"
        Public Const cPTCsomag = "P_CSG"
        Public Const cPTEuropaPluszCsomag = "P_EUP"
        Public Const cPTErtekCsomag = "P_ERC"
        Public Const cPTNemzetkoziAjanlott = "P_ANL"
        Public Const cPTNemzetkoziAjanlottTeteles = "P_TNL"
        Public Const cPTNemzetkoziErteklevel = "P_ENL"
        Public Const cPTLevel = "P_LEV"
        Public Const cPTAruminta = "P_ARU"
        Public Const cPTKozonsegesAruminta = "P_KAR"
        Public Const cPTTetelesAruminta = "P_TAR"
        Public Const cPTKAjanlottLevel = "P_KAJ"
        Public Const cPTKEVisszaLevel = "P_EVI"
        Public Const cPTFlexiNormalUzletiLevel = "P_FLN"
        Public Const cPTFlexiElsobbsegiUzletiLevel = "P_FLE"

        ''' <summary>
        ''' The Net parcel has four "P_" codes (plain, cash on delivery, cash, cash on delivery with
        ''' cash) but only two service codes, A_176_NET and A_176_NKP.
        ''' </summary>
        Public Const cPTNetCsomag = "P_NET"
        Public Const cPTUtanvetelesNetCsomag = "P_NEU"
        Public Const cPTKeszpenzesNetCsomag = "P_NKP"
        Public Const cPTUtanvetelesKeszpenzesNetCsomag = "P_NKU"

        Public Const cKezbHazhoz = "H"
        Public Const cKezbPostan = "P"
        Public Const cKezbAznap = "A"
        Public Const cKezbMasnap = "M"

        ''' <summary>
        ''' According to the summaries of cParBErtekhErtcsom and cParKErtekhErtcsom, the "b_" and
        ''' "k_" key prefixes mark domestic and international variants. cParBSulyhStandard does not
        ''' follow that pattern: its key is "st_also_hatar", so searching for "b_" keys will not
        ''' find it.
        ''' </summary>
        Public Const cParBSulyhMeret = "b_sulyh_meret"
        Public Const cParBSulyhHKezb = "b_sulyh_hkezb"
        Public Const cParKSulyhMeret = "k_sulyh_meret"
        Public Const cParBSulyhStandard = "st_also_hatar"
        ''' <summary>
        ''' clsEMS.KedvezmenyesSzukseges reads this key. A weight equal to or below the value
        ''' qualifies; for example, with a limit of 2000, a weight of 2000 gives True and 2001 gives
        ''' False.
        ''' </summary>
        Public Const cParKSulyhKedv = "k_sulyh_kedv"

        Public Const cSzorzosDijSzorzandoAlapdij = "ALAPDIJ"
        Public Const cSzorzosDijSzorzandoTeljesdij = "TELJESDIJ"

        ''' <summary>
        ''' These repeat cSzNetCsomag and cSzKpNetCsomag. Their group "A_176" lies inside cCsopPBP
        ''' ("A_17").
        ''' </summary>
        Public Const cSzDALVORIXNetCsomag = "A_176_NET"
        Public Const cSzDALVORIXNetCsomagKeszpenzes = "A_176_NKP"
        Public Const cCsopDALVORIXNetCsomag = "A_176"

        ''' <summary>
        ''' Non-standard size is marked with "N" here rather than "0". clsEMS starts its size field
        ''' with this value.
        ''' </summary>
        Public Const cMeretNemStandard = "N"

        ''' <summary>
        ''' clsEMS turns its discounted flag into text: True becomes "1" and False becomes "0". The
        ''' same two values are used by cTorzsIgen/cTorzsNem and
        ''' cMeretSzabvanyos/cMeretNemSzabvanyos, so only the field tells them apart.
        ''' </summary>
        Public Const cPRINT = "1"
        Public Const cPAKK = "0"

    End Class
End Namespace
