' Holds the editable state of an international shipment on top of clsKuldemeny and writes it into
' a NemzetkoziKuldemenyEntity for saving. Fee and cash-on-delivery figures come from the attached
' K_UVT, K_ENY and K_BER services, looked up through the default indexer. UpdateEntity compares
' the current state with the stored entity through CimiratNyomtatasSzukseges and
' TertivevenyNyomtatasSzukseges to decide whether a fresh Ragszam is needed. It then copies every
' field, reconciles the document and customs child rows and finally calls the subclass hook.
' SetDokumentumokVamadatok must fill Dokumentumok and Vamadatok before UpdateEntity runs, because
' its loops enumerate both lists. GetEntityForCopy builds an unsaved duplicate from the same
' state.
Imports Cimiratkitolto.Model
Imports ClsStr1
Imports ZallaZa.CommonLib

Namespace DralaTo
''' <summary>
''' Subclasses supply the identifier format through UpdateAzonosito and any extra entity fields
''' through the parameterless UpdateEntity hook.
''' </summary>
Public MustInherit Class clsNemzetkoziBase
    Inherits clsKuldemeny
    ''' <summary>
    ''' Backing entity shared by the Entity property and both UpdateEntity overloads. Nothing or Id
    ''' = 0 means it has not been stored yet, and UpdateEntity then treats the shipment as new.
    ''' </summary>
    Protected Friend moEntity As NemzetkoziKuldemenyEntity

    Private msUgyfelAdat1 As String = ""
    Private msUgyfelAdat2 As String = ""
    Private msMegjegyzes As String = ""
    ''' <summary>
    ''' Copied into CimiratEmailStatusz both when a new entity is created and on every update.
    ''' </summary>
    Private iEmailStatus As Integer = 0

    ''' <summary>
    ''' In-memory document rows. UpdateEntity and the change checks enumerate this list, so it must
    ''' be set, normally by SetDokumentumokVamadatok, before they run.
    ''' </summary>
    Public Dokumentumok As List(Of clsNemzetkoziDokumentum)
    Private _vamadatok As List(Of clsNemzetkoziVamadat)

    Protected msAzonosito As String = ""
    Private mdVamertek As Decimal
    Private msExportEngedelyszam As String = ""
    Private msValutanem As String = ""
    Private msUtanvetelValutanem As String = ""

    Friend ImportEntity As NemzetkoziKuldemenyEntity
    Private moInverzKapcsolodoKuldemenye As clsNemzetkoziBase
    ''' <summary>
    ''' True on a shipment that another shipment has taken as its inverse partner. It is set only
    ''' through the other shipment's oInverzKapcsolodoKuldemenye setter.
    ''' </summary>
    Private mbInverzApa As Boolean = False
    Private mKuldemenyKategoria As Integer
    Private mKuldemenyKategoriaMagyarazat As String
    Private mKezbesithetetlensegRendelkezes As Integer
    Private mKezbesithetetlensegRendelkezesParameter As String
    Private mKezbesithetetlensegRendelkezesSzallitasiMod As Integer

    ''' <summary>
    ''' Subclass hook, called as the last step of the public UpdateEntity after every base field and
    ''' child row has been written to moEntity.
    ''' </summary>
    Protected Friend MustOverride Sub UpdateEntity()
    Public Property Vamadatok As List(Of clsNemzetkoziVamadat)
        Get
            Return _vamadatok
        End Get
        Set(value As List(Of clsNemzetkoziVamadat))
            _vamadatok = value
        End Set
    End Property
    ''' <summary>
    ''' Called by UpdateEntity with the chosen Ragszam before the entity is filled. The entity's
    ''' Azonosito is then taken from the Azonosito property, not from this return value.
    ''' </summary>
    Public MustOverride Function UpdateAzonosito(ByVal iSorszam As Long) As String
    Public Sub New()
    End Sub
    Public Property bInverzApa() As Boolean
        Get
            Return mbInverzApa
        End Get
        Set(ByVal value As Boolean)
            mbInverzApa = value
        End Set
    End Property
    ''' <summary>
    ''' The setter keeps the partner's bInverzApa flag in step. Assigning a shipment marks it True,
    ''' and assigning Nothing resets the previous partner to False. Assigning one partner over
    ''' another leaves the earlier partner's flag as it was.
    ''' </summary>
    Public Property oInverzKapcsolodoKuldemenye() As clsNemzetkoziBase
        Get
            Return moInverzKapcsolodoKuldemenye
        End Get
        Set(ByVal value As clsNemzetkoziBase)
            If value Is Nothing Then
                If Not moInverzKapcsolodoKuldemenye Is Nothing Then
                    moInverzKapcsolodoKuldemenye.bInverzApa = False
                End If
            Else
                value.bInverzApa = True
            End If
            moInverzKapcsolodoKuldemenye = value
        End Set
    End Property

    ''' <summary>
    ''' Loads both child lists from the given entity through clsNemzetkoziHelper. This replaces any
    ''' lists held before.
    ''' </summary>
    Public Sub SetDokumentumokVamadatok(oKuldemenyEntity As NemzetkoziKuldemenyEntity)
        Dokumentumok = clsNemzetkoziHelper.getDokumentumok(oKuldemenyEntity)
        Vamadatok = clsNemzetkoziHelper.getVamadatok(oKuldemenyEntity)
    End Sub
    Public Sub SetKuldemenyKategoria(KuldemenyKategoriaId As Integer)
        mKuldemenyKategoria = KuldemenyKategoriaId
    End Sub
    Public Sub SetKuldemenyKategoriaMagyarazat(KuldemenyKategoriaMagyarazat As String)
        mKuldemenyKategoriaMagyarazat = KuldemenyKategoriaMagyarazat
    End Sub
    Public Sub SetKezbesithetetlensegRendelkezes(KezbesithetetlensegRendelkezesId As Integer)
        mKezbesithetetlensegRendelkezes = KezbesithetetlensegRendelkezesId
    End Sub
    Public Sub SetKezbesithetetlensegRendelkezesParameter(KezbesithetetlensegRendelkezesParameter As String)
        mKezbesithetetlensegRendelkezesParameter = KezbesithetetlensegRendelkezesParameter
    End Sub
    Public Sub SetKezbesithetetlensegRendelkezesSzallitasiMod(KezbesithetetlensegRendelkezesSzallitasiMod As Integer)
        mKezbesithetetlensegRendelkezesSzallitasiMod = KezbesithetetlensegRendelkezesSzallitasiMod
    End Sub

    ''' <summary>
    ''' Read-only. It changes only through RestoreAzonosito or through subclasses writing
    ''' msAzonosito, typically from UpdateAzonosito.
    ''' </summary>
    Public ReadOnly Property Azonosito As String
        Get
            Return msAzonosito
        End Get

    End Property
    ''' <summary>
    ''' Sets the identifier directly, without going through UpdateAzonosito or taking a new number.
    ''' </summary>
    Public Sub RestoreAzonosito(ByVal extAzon)
        msAzonosito = extAzon
    End Sub

    Public Property Entity As NemzetkoziKuldemenyEntity
        Get
            Return moEntity
        End Get
        Set(value As NemzetkoziKuldemenyEntity)
            moEntity = value
        End Set
    End Property

    ''' <summary>
    ''' When a K_BER service is attached, the fee comes from Porto(), and reading this property also
    ''' stores Alapdij into FizAlapdij as a side effect. Otherwise it returns the base FizDij and
    ''' leaves FizAlapdij unchanged. UpdateEntity reads this before FizAlapdij for that reason.
    ''' </summary>
    Public ReadOnly Property FizDij_() As Decimal
        Get
            If Not Me("K_BER") Is Nothing Then
                Dim dFizAlap As Decimal = Me.Alapdij
                Dim dTeljesFizdij As Decimal = Porto()
                FizAlapdij = dFizAlap
                Return dTeljesFizdij
            Else
                Return MyBase.FizDij
            End If
        End Get
    End Property

    ''' <summary>
    ''' Zero without a K_UVT service. The DirectCast throws if the K_UVT entry is not a clsKSzUVT.
    ''' </summary>
    Public Overridable ReadOnly Property dEUtDij As Decimal
        Get
            Dim oUVT As clsIgKulonSzolg = Me("K_UVT")
            If oUVT Is Nothing Then
                Return 0D
            Else
                Return DirectCast(oUVT, clsKSzUVT).dEUtDij
            End If
        End Get
    End Property
    ''' <summary>
    ''' Subclasses override this to supply the DijTipus value that UpdateEntity writes. The base
    ''' returns an empty string.
    ''' </summary>
    Public Overridable ReadOnly Property getDijTipus As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Builds a new set of service ids on every read, so duplicates collapse and callers may change
    ''' the result without touching the shipment's services.
    ''' </summary>
    Public ReadOnly Property listKulonszolgaltatasok() As HashSet(Of String)
        Get
            Dim vissza As New HashSet(Of String)
            For Each Ksz As clsIgKulonSzolg In IgenybevettKSzolgok.Values
                vissza.Add(Ksz.KulonSzolg.sKSzolgId)
            Next
            Return vissza
        End Get
    End Property

    '' Virtuális, mert a postázási modulokra vonatkozóan a szállítási díj mást jelent, mint az FI vagy FII modulra vonatkozóan

    Public Overridable ReadOnly Property dSzallitasiDij() As Decimal
        Get
            ' Only when K_UVT has bFizdijjalNoveltUV set is the fee added. For example, FizDij_
            ' 1000, original amount 5000 and dEUtDij 50 give 6050. Without the flag, or without
            ' K_UVT, the result is 0.
            If Me.bFizdijjalNoveltUV = True Then
                Return Me.FizDij_ + Me.dEredetiUVOsszeg + dEUtDij
            Else
                Return 0D
            End If
        End Get
    End Property

    ''' <summary>
    ''' The amount held by the K_UVT service before any fee increase. UpdateEntity stores this value
    ''' in UvOsszeg.
    ''' </summary>
    Public ReadOnly Property dEredetiUVOsszeg() As Decimal
        Get
            Dim oUVT As clsIgKulonSzolg = Me("K_UVT")
            If oUVT Is Nothing Then
                Return 0D
            Else
                Return DirectCast(oUVT, clsKSzUVT).dEredetiUVOsszeg
            End If
        End Get
    End Property

    Public ReadOnly Property bFizdijjalNoveltUV() As Boolean
        Get
            Dim oUVT As clsIgKulonSzolg = Me("K_UVT")
            If oUVT Is Nothing Then
                Return False
            Else
                Return DirectCast(oUVT, clsKSzUVT).bFizdijjalNoveltUV
            End If
        End Get
    End Property

    ''' <summary>
    ''' Copies only name, postal code and town into the recipient. The remaining recipient fields
    ''' keep their values.
    ''' </summary>
    Public Sub SetCimadat(ByVal xoCimadat As clsNemzetkoziSzallitmanyCimadat)
        Me.GetCimzett().Nev = xoCimadat.sNev
        Me.GetCimzett().SetIranyitoszam(xoCimadat.sIrsz)
        Me.GetCimzett().Telepules = xoCimadat.sTelepules
    End Sub

    Public Property sUgyfelAdat1() As String
        Get
            Return msUgyfelAdat1
        End Get
        Set(ByVal value As String)
            msUgyfelAdat1 = value
        End Set
    End Property

    Public Property dVamertek As Decimal
        Get
            Return mdVamertek
        End Get
        Set(value As Decimal)
            mdVamertek = value
        End Set
    End Property
    Public Property sExportEngedelyszam As String
        Get
            Return msExportEngedelyszam
        End Get
        Set(value As String)
            msExportEngedelyszam = value
        End Set
    End Property
    Public Property sValutanem As String
        Get
            Return msValutanem
        End Get
        Set(value As String)
            msValutanem = value
        End Set
    End Property
    Public Property sUtanvetelValutanem As String
        Get
            Return msUtanvetelValutanem
        End Get
        Set(value As String)
            msUtanvetelValutanem = value
        End Set
    End Property

    Public Property sUgyfelAdat2() As String
        Get
            Return msUgyfelAdat2
        End Get
        Set(ByVal value As String)
            msUgyfelAdat2 = value
        End Set
    End Property

    Public ReadOnly Property KuldemenyKategoria() As Integer
        Get
            Return mKuldemenyKategoria
        End Get
    End Property
    Public ReadOnly Property KuldemenyKategoriaMagyarazat() As String
        Get
            Return mKuldemenyKategoriaMagyarazat
        End Get
    End Property
    Public ReadOnly Property KezbesithetetlensegRendelkezes() As Integer
        Get
            Return mKezbesithetetlensegRendelkezes
        End Get
    End Property
    Public ReadOnly Property KezbesithetetlensegRendelkezesParameter() As String
        Get
            Return mKezbesithetetlensegRendelkezesParameter
        End Get
    End Property
    Public ReadOnly Property KezbesithetetlensegRendelkezesSzallitasiMod() As Integer
        Get
            Return mKezbesithetetlensegRendelkezesSzallitasiMod
        End Get
    End Property

    Public Property sMegjegyzes() As String
        Get
            Return msMegjegyzes
        End Get
        Set(ByVal value As String)
            msMegjegyzes = value
        End Set
    End Property

    Public Property EmailStatus() As Integer
        Get
            Return iEmailStatus
        End Get
        Set(ByVal value As Integer)
            iEmailStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Same K_UVT lookup as dEUtDij, but returns 0.0 as a Double when the service is absent.
    ''' </summary>
    Public ReadOnly Property iEUtDijSzazalek() As Double
        Get
            Dim oUVT As clsIgKulonSzolg = Me("K_UVT")
            If oUVT Is Nothing Then
                Return 0.0
            Else
                Return DirectCast(oUVT, clsKSzUVT).iEUtDijSzazalek
            End If
        End Get

    End Property


    ''' <summary>
    ''' Returns an empty string on success, or the exception message when taking a number from
    ''' xoLock fails. Child entities that the in-memory lists no longer contain are only collected
    ''' into oDokListDelete and oVamListDelete for the caller; they are not removed here. With
    ''' Import set, new child rows are not added to the entity.
    ''' </summary>
    Public Function UpdateEntity(ByVal xoJegyzek As NemzetkoziFeladojegyzekEntity, ByRef xoLock As ISorszamLock,
             ByRef oDokListDelete As List(Of NemzetkoziKuldemenyDokumentumEntity), ByRef oVamListDelete As List(Of NemzetkoziKuldemenyVamadatEntity),
             ByVal Import As Boolean) As String
        Dim CimiratNyomtat As Integer = 0
        Dim TertivevenyNyomtat As Integer = 0

        Dim bUjKuldemeny As Boolean = False
        Dim bDummy As Boolean = False

        ' A new entity joins xoJegyzek.Kuldemenyek at once. If getting a number fails later, the
        ' method returns early with the entity already added.
        If moEntity Is Nothing Then
            moEntity = New NemzetkoziKuldemenyEntity()
            moEntity.CimiratEmailStatusz = iEmailStatus
            xoJegyzek.Kuldemenyek.Add(moEntity)
            bUjKuldemeny = True
        Else
            ' An entity that exists but was never saved still counts as new, so it receives a
            ' number.
            If (moEntity.Id = 0) Then
                bUjKuldemeny = True
            Else
                TertivevenyNyomtat = moEntity.TertivevenyStatusz
                CimiratNyomtat = moEntity.CimiratNyomtatasiStatusz
                bDummy = moEntity.isDummySorszam
                iEmailStatus = iEmailStatus

                ' Status 1 together with any change that affects the printout raises the status to
                ' 2. It also forces a new number, so the changed shipment is not reprinted under
                ' the old one.
                If moEntity.CimiratNyomtatasiStatusz = 1 AndAlso CimiratNyomtatasSzukseges() Then
                    CimiratNyomtat = 2
                    bUjKuldemeny = True
                End If

                ' A return-receipt change raises that status to 2 in the same way, but it does not
                ' by itself force a new number.
                If moEntity.TertivevenyStatusz = 1 AndAlso TertivevenyNyomtatasSzukseges() Then
                    TertivevenyNyomtat = 2
                End If

                ' A stored dummy number is swapped for a real one as soon as the lock no longer
                ' hands out dummy numbers.
                If moEntity.isDummySorszam AndAlso xoLock.bIsDummy = False Then
                    bUjKuldemeny = True
                End If

            End If
        End If

        Dim iRagszam As Long = 0

        If bUjKuldemeny = True Then
            ' An inverse shipment with a partner always reuses the partner's Ragszam rather than
            ' taking one from the lock. If that differs from the stored number while the printout
            ' status is 1, the status goes to 2.
            If Me.isInverz AndAlso Not Me.oInverzKapcsolodoKuldemenye Is Nothing Then
                iRagszam = Me.oInverzKapcsolodoKuldemenye.Entity.Ragszam
                If CimiratNyomtat = 1 AndAlso Not iRagszam = moEntity.Ragszam Then
                    CimiratNyomtat = 2
                End If
            Else
                Try
                    ' Takes the next number from the lock (the call is passed 2) and records
                    ' whether it is a dummy, so the check above can replace it later.
                    iRagszam = xoLock.AktualisSorszamElhasznal(2)
                    bDummy = xoLock.bIsDummy
                Catch ex As Exception
                    Return ex.Message
                End Try
            End If
        Else
            If Me.isInverz AndAlso Not Me.oInverzKapcsolodoKuldemenye Is Nothing Then
                iRagszam = Me.oInverzKapcsolodoKuldemenye.Entity.Ragszam
                If CimiratNyomtat = 1 AndAlso Not iRagszam = moEntity.Ragszam Then
                    CimiratNyomtat = 2
                End If
            Else
                ' An unchanged, already saved shipment keeps its stored number.
                iRagszam = moEntity.Ragszam
            End If
        End If
        ' Must run before the With block, which reads Azonosito.
        UpdateAzonosito(iRagszam)

        With moEntity
            ' FizDij_ is read first because reading it can update FizAlapdij, which the next line
            ' stores.
            .FizDij = Me.FizDij_
            .AlapDij = Me.FizAlapdij
            .Alapszolgaltatas = AlapSzolg.sSzolgId
            .Azonosito = Azonosito
            .CimiratNyomtatasiStatusz = CimiratNyomtat
            .TertivevenyStatusz = TertivevenyNyomtat
            .CimiratEmailStatusz = iEmailStatus

            ' The recipient's fields are written again on every update, so the stored values
            ' always match the in-memory recipient at save time.
            .CimzettEmail = GetCimzett().sEmail
            .CimzettIrsz = GetCimzett().sIrsz
            ' The null-conditional leaves CimzettOrszag as Nothing when the recipient has no
            ' country.
            .CimzettOrszag = GetCimzett().Orszag?.sOrszId
            .CimzettSzervezet = GetCimzett().Szervezet
            .CimzettFax = GetCimzett().sFax
            .CimzettNev = GetCimzett().Nev
            .CimzettPartnerKod = GetCimzett().sPartnerKod
            .CimzettTelefon = GetCimzett().sTelefon
            .CimzettTelepules = GetCimzett().Telepules
            .CimzettCim = GetCimzett().Cim
            .DijTipus = getDijTipus
            .EEloj = GetCimzett().iEE
            .EErt = GetFelado().iEE
            .EnyOsszeg = Me.dENYOsszeg
            .Feladojegyzek = xoJegyzek
            .FeladojegyzekId = xoJegyzek.Id
            .IsFizDijalNoveltUv = Me.bFizdijjalNoveltUV
            .EUtDij = dEUtDij
            .EUtDijSzazalek = iEUtDijSzazalek
            .SzallitasiDij = Me.dSzallitasiDij
            .IsInverz = Me.isInverz
            ' Fixed value. GetEntityForCopy writes the same value.
            .KezbHely = "HA"
            .Kulonszolgaltatasok = listKulonszolgaltatasok

            .Megjegyzes = msMegjegyzes
            .Ragszam = iRagszam
            .isDummySorszam = bDummy
            .Suly = Me.Suly

            .KuldemenyKategoria = Me.KuldemenyKategoria
            .KuldemenyKategoriaMagyarazat = Me.KuldemenyKategoriaMagyarazat
            .KezbesithetetlensegRendelkezes = Me.KezbesithetetlensegRendelkezes
            .KezbesithetetlensegRendelkezesParameter = Me.KezbesithetetlensegRendelkezesParameter
            .KezbesithetetlensegRendelkezesSzallitasiMod = Me.KezbesithetetlensegRendelkezesSzallitasiMod

            ' Comma-joined form of the same service set. The change checks later parse it back
            ' into a set, so its order does not matter.
            .Szolgaltatasok = String.Join(",", .Kulonszolgaltatasok.ToArray)
            .SzolgValtozat = SzolgValtozat.sValtozatId
            .Tipus = .Alapszolgaltatas
            .Ugyfeladat1 = msUgyfelAdat1
            .Ugyfeladat2 = msUgyfelAdat2
            .UvOsszeg = dEredetiUVOsszeg
            .IsExtra = False
            .Vamertek = mdVamertek
            .ExportEngedelyszam = msExportEngedelyszam
            .Valutanem = msValutanem
            .UtanvetelValutanem = msUtanvetelValutanem
            ' EMSPrintPakk is set only for clsEMS instances: 1 when Kedvezmenyes is set, otherwise
            ' 0. Other subclasses leave the stored value as it is.
            Dim CastEMS As clsEMS = TryCast(Me, clsEMS)
            If Not CastEMS Is Nothing Then
                moEntity.EMSPrintPakk = If(CastEMS.Kedvezmenyes, 1, 0)
            End If

        End With

        ' Saved document rows (Id > 0) whose Id is missing from Dokumentumok are queued for
        ' deletion. Unsaved rows are skipped.
        For Each oDokumentumEntity As NemzetkoziKuldemenyDokumentumEntity In moEntity.Dokumentumok
            If oDokumentumEntity.Id > 0 Then
                Dim bDokumentumValosz As Boolean = False
                For Each oDokumentum As clsNemzetkoziDokumentum In Dokumentumok
                    If oDokumentumEntity.Id = oDokumentum.id Then
                        bDokumentumValosz = True
                        Exit For
                    End If
                Next
                If bDokumentumValosz = False Then
                    oDokListDelete.Add(oDokumentumEntity)
                End If
            End If
        Next

        ' Same reconciliation for customs rows: saved rows with no in-memory counterpart are
        ' queued in oVamListDelete.
        For Each oVamdatEntity As NemzetkoziKuldemenyVamadatEntity In moEntity.Vamadatok
            If oVamdatEntity.Id > 0 Then
                Dim bVamValosz As Boolean = False
                For Each oVamadat As clsNemzetkoziVamadat In Vamadatok
                    If oVamdatEntity.Id = oVamadat.id Then
                        bVamValosz = True
                        Exit For
                    End If
                Next
                If bVamValosz = False Then
                    oVamListDelete.Add(oVamdatEntity)
                End If
            End If

        Next


        ' A kuld_id of 0 marks a document not yet attached to a stored shipment, so a new child
        ' entity is created. Any other row overwrites the matching entity's fields by Id and is
        ' silently ignored when there is no match.
        For Each oDokumentum As clsNemzetkoziDokumentum In Dokumentumok
            If oDokumentum.kuld_id = 0 Then
                If Not Import Then
                    moEntity.Dokumentumok.Add(oDokumentum.getEntity(moEntity))
                End If
            Else
                For Each oDokumentumEntity As NemzetkoziKuldemenyDokumentumEntity In moEntity.Dokumentumok
                    If oDokumentumEntity.Id = oDokumentum.id Then
                        oDokumentumEntity.DokumentumAzonositoSzam = oDokumentum.dokumentum_azonosito_szam
                        oDokumentumEntity.DokumentumTipus = oDokumentum.dokumentum_tipus
                        oDokumentumEntity.NyomtatvanySzam = oDokumentum.nyomtatvanyszam
                        Exit For
                    End If
                Next
            End If

        Next

        ' Customs rows follow the same rule as documents: new rows are appended unless Import is
        ' set, and existing ones are updated field by field where the Id matches.
        For Each oVamadat As clsNemzetkoziVamadat In Vamadatok
            If oVamadat.kuld_id = 0 Then
                If Not Import Then
                    moEntity.Vamadatok.Add(oVamadat.getEntity(moEntity))
                End If
            Else
                For Each oVamadatEntity As NemzetkoziKuldemenyVamadatEntity In moEntity.Vamadatok
                    If oVamadatEntity.Id = oVamadat.id Then
                        oVamadatEntity.AruMegnevezes = oVamadat.aru_megnevzes
                        oVamadatEntity.AruErtek = oVamadat.aru_ertek
                        oVamadatEntity.AruMennyiseg = oVamadat.aru_mennyiseg
                        oVamadatEntity.AruMennyisegEgysege = oVamadat.aru_mennyisegiegyseg
                        oVamadatEntity.NettoTomegMennyisegiEgyseg = oVamadat.aru_nettotomegmennyisegiegyseg
                        oVamadatEntity.SzarmazasiOrszag = oVamadat.aru_orszag
                        oVamadatEntity.VamTarifakod = oVamadat.vam_tarifakod
                        Exit For
                    End If
                Next

            End If
        Next
        ' Runs last, so the subclass sees the base fields and child collections already updated.
        UpdateEntity()

        Return ""

    End Function

    ''' <summary>
    ''' True when there is no entity, no recipient, or any compared field differs from the stored
    ''' one. A missing country or postal code also counts as a change. VB string comparison treats
    ''' Nothing and "" as equal, so a field that is Nothing on one side and empty on the other is
    ''' not a change.
    ''' </summary>
    Private Function CimadatbanTortentValtozas() As Boolean
        If Me.moEntity Is Nothing Then
            Return True
        End If
        If Me.GetCimzett() Is Nothing Then
            Return True
        End If

        If Me.msUgyfelAdat1 <> Me.moEntity.Ugyfeladat1 Then
            Return True
        End If

        If Me.msUgyfelAdat2 <> Me.moEntity.Ugyfeladat2 Then
            Return True
        End If

        If Me.msMegjegyzes <> Me.moEntity.Megjegyzes Then
            Return True
        End If

        If Me.GetCimzett().Orszag Is Nothing Then
            Return True
        End If

        If Me.GetCimzett().Orszag.sOrszId <> Me.moEntity.CimzettOrszag Then
            Return True
        End If

        If Me.GetCimzett().Iranyitoszam Is Nothing Then
            Return True
        End If

        If Me.GetCimzett().Iranyitoszam.sIrsz <> Me.moEntity.CimzettIrsz Then
            Return True
        End If

        If Me.GetCimzett().Telepules <> Me.moEntity.CimzettTelepules Then
            Return True
        End If

        If Me.GetCimzett().Cim <> Me.moEntity.CimzettCim Then
            Return True
        End If

        If Me.GetCimzett().sFax <> Me.moEntity.CimzettFax Then
            Return True
        End If

        If Me.GetCimzett().sTelefon <> Me.moEntity.CimzettTelefon Then
            Return True
        End If

        If Me.GetCimzett().sEmail <> Me.moEntity.CimzettEmail Then
            Return True
        End If

        If Me.GetCimzett().Szervezet <> Me.moEntity.CimzettSzervezet Then
            Return True
        End If

        If Me.GetCimzett().Nev <> Me.moEntity.CimzettNev Then
            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' Decides whether the printout must be renewed. An unsaved shipment always needs one.
    ''' Otherwise the method checks, in order, address data, base service, weight and amounts,
    ''' category and undeliverability settings, customs rows, documents and finally the service set,
    ''' and returns True at the first difference.
    ''' </summary>
    Private Function CimiratNyomtatasSzukseges() As Boolean
        If Me.moEntity Is Nothing Then
            Return True
        End If

        If Me.moEntity.Id = 0 Then
            Return True
        End If

        '' Cimadat
        If Me.CimadatbanTortentValtozas() Then
            Return True
        End If
        '' Alapszolgaltatás
        If Not Me.AlapSzolg Is Nothing AndAlso Not Me.AlapSzolg.sSzolgId = Me.moEntity.Alapszolgaltatas Then
            Return True
        End If

        '' Kulönszolgáltatások

        If Me.Suly <> Me.moEntity.Suly OrElse
         Me.dENYOsszeg <> Me.moEntity.EnyOsszeg OrElse
         Me.dUVOsszeg <> Me.moEntity.UvOsszeg + If(Me.moEntity.IsFizDijalNoveltUv, Me.moEntity.FizDij + Me.moEntity.EUtDij, 0) OrElse
         Me.dVamertek <> Me.moEntity.Vamertek OrElse
         Not Me.msValutanem = Me.moEntity.Valutanem OrElse
         Not Me.msUtanvetelValutanem = Me.moEntity.UtanvetelValutanem Then
            Return True
        End If

        If Me.KuldemenyKategoria <> Me.moEntity.KuldemenyKategoria Then
            Return True
        End If

        If Me.KuldemenyKategoriaMagyarazat <> Me.moEntity.KuldemenyKategoriaMagyarazat Then
            Return True
        End If
        If Me.KezbesithetetlensegRendelkezes <> Me.moEntity.KezbesithetetlensegRendelkezes Then
            Return True
        End If
        If Me.KezbesithetetlensegRendelkezesParameter <> Me.moEntity.KezbesithetetlensegRendelkezesParameter Then
            Return True
        End If
        If Me.KezbesithetetlensegRendelkezesSzallitasiMod <> Me.moEntity.KezbesithetetlensegRendelkezesSzallitasiMod Then
            Return True
        End If
        ' Exactly one side being Nothing counts as a change.
        If Me.Vamadatok Is Nothing And Not Me.moEntity.Vamadatok Is Nothing Then
            Return True
        End If

        If Not Me.Vamadatok Is Nothing And Me.moEntity.Vamadatok Is Nothing Then
            Return True
        End If

        ' With equal counts, every in-memory row must have a stored row equal in all seven fields,
        ' and the reverse. Row order and Id are ignored.
        If Not Me.Vamadatok Is Nothing And Not Me.moEntity.Vamadatok Is Nothing Then
            If Not (Me.Vamadatok.Count = Me.moEntity.Vamadatok.Count) Then
                Return True
            Else
                For Each oVamadat As clsNemzetkoziVamadat In Me.Vamadatok

                    If Enumerable.FirstOrDefault(
                        Me.moEntity.Vamadatok, Function(EV As NemzetkoziKuldemenyVamadatEntity)
                                                   Return EV.AruMennyiseg = oVamadat.aru_mennyiseg And
                                                       EV.AruMennyisegEgysege = oVamadat.aru_mennyisegiegyseg And
                                                   EV.AruMegnevezes = oVamadat.aru_megnevzes And
                                                   EV.AruErtek = oVamadat.aru_ertek And
                                                   EV.VamTarifakod = oVamadat.vam_tarifakod And
                                                   EV.SzarmazasiOrszag = oVamadat.aru_orszag And
                                                   EV.NettoTomegMennyisegiEgyseg = oVamadat.aru_nettotomegmennyisegiegyseg
                                               End Function) Is Nothing Then
                        Return True
                    End If
                Next
                For Each oEVamadat As NemzetkoziKuldemenyVamadatEntity In Me.moEntity.Vamadatok
                    If Enumerable.FirstOrDefault(
                        Me.Vamadatok, Function(V As clsNemzetkoziVamadat)
                                          Return oEVamadat.AruMennyiseg = V.aru_mennyiseg And
                                               oEVamadat.AruMennyisegEgysege = V.aru_mennyisegiegyseg And
                                               oEVamadat.AruMegnevezes = V.aru_megnevzes And
                                               oEVamadat.AruErtek = V.aru_ertek And
                                               oEVamadat.VamTarifakod = V.vam_tarifakod And
                       oEVamadat.SzarmazasiOrszag = V.aru_orszag And
                       oEVamadat.NettoTomegMennyisegiEgyseg = V.aru_nettotomegmennyisegiegyseg
                                      End Function) Is Nothing Then
                        Return True
                    End If
                Next
            End If
        End If

        '' Dokumentumok
        If Me.Dokumentumok Is Nothing And Not Me.moEntity.Dokumentumok Is Nothing Then
            Return True
        End If

        If Not Me.Dokumentumok Is Nothing And Me.moEntity.Dokumentumok Is Nothing Then
            Return True
        End If

        If Not Me.Dokumentumok Is Nothing And Not Me.moEntity.Dokumentumok Is Nothing Then
            If Not (Me.Dokumentumok.Count = Me.moEntity.Dokumentumok.Count) Then
                Return True
            Else
                For Each oDokumentum As clsNemzetkoziDokumentum In Me.Dokumentumok
                    If Enumerable.FirstOrDefault(
                        Me.moEntity.Dokumentumok, Function(ED As NemzetkoziKuldemenyDokumentumEntity)
                                                      Return ED.DokumentumAzonositoSzam = oDokumentum.dokumentum_azonosito_szam And
                                ED.DokumentumTipus = oDokumentum.dokumentum_tipus And
                                ED.NyomtatvanySzam = oDokumentum.nyomtatvanyszam
                                                  End Function) Is Nothing Then
                        Return True
                    End If
                Next
                For Each oDokumentumEntity As NemzetkoziKuldemenyDokumentumEntity In Me.moEntity.Dokumentumok
                    If Enumerable.FirstOrDefault(
                        Me.Dokumentumok, Function(D As clsNemzetkoziDokumentum)
                                                          Return oDokumentumEntity.DokumentumAzonositoSzam = D.dokumentum_azonosito_szam And
           oDokumentumEntity.DokumentumTipus = D.dokumentum_tipus And
         oDokumentumEntity.NyomtatvanySzam = D.nyomtatvanyszam
                                      End Function) Is Nothing Then
                        Return True
                    End If
                Next
            End If
        End If

        '' Kulönszolgáltatások
        Dim entitySet As New CommonLib.clsHalmaz(","c, False)
        ' The stored comma list and the current service ids are both loaded into clsHalmaz sets.
        ' The condition then compares their Szamossaga values and the Szamossaga of their Unio
        ' with the stored set's.
        entitySet.ErtekStr = Me.moEntity.Szolgaltatasok
        Dim kszSet As New CommonLib.clsHalmaz(","c, False)
        kszSet.ErtekStr = String.Join(",", Me.listKulonszolgaltatasok.ToArray)

        If entitySet.Szamossaga <> kszSet.Szamossaga Or Not entitySet.Unio(kszSet).Szamossaga = entitySet.Szamossaga Then
            Return True
        End If
        Return False

    End Function


    Private Function IsEqual(ByVal first As List(Of clsNemzetkoziVamadat), ByVal secound As ICollection(Of NemzetkoziKuldemenyVamadatEntity)) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Decides whether the return receipt must be renewed. Besides the cash-on-delivery amount,
    ''' only the K_UVT and K_SKZ service ids are taken into account, so other service changes do not
    ''' trigger it.
    ''' </summary>
    Private Function TertivevenyNyomtatasSzukseges() As Boolean
        If Me.moEntity Is Nothing Then
            Return True
        End If

        If Me.moEntity.Id = 0 Then
            Return True
        End If

        '' Kezeljük úgy, mintha dUVOsszeg adatai tartalmazná a FizDijat. Így a tértivevény nyomtatása csak erre az esetre érvényes.
        If Me.dUVOsszeg <> Me.moEntity.UvOsszeg + If(Me.moEntity.IsFizDijalNoveltUv, Me.moEntity.FizDij + Me.moEntity.EUtDij, 0) Then
            Return True
        End If

        '' Kulönszolgáltatások
        Dim entitySzuro As New CommonLib.clsHalmaz(String.Format("{0},{1}", "K_UVT", "K_SKZ"))
        Dim kszSzuro As New CommonLib.clsHalmaz(String.Format("{0},{1}", "K_UVT", "K_SKZ"))
        Dim entitySet As New CommonLib.clsHalmaz(","c, False)
        entitySet.ErtekStr = Me.moEntity.Szolgaltatasok
        entitySet = entitySet.Metszet(entitySzuro)
        Dim kszSet As New CommonLib.clsHalmaz(","c, False)
        kszSet.ErtekStr = String.Join(",", Me.listKulonszolgaltatasok.ToArray)
        kszSet = kszSet.Metszet(kszSzuro)

        If entitySet.Szamossaga <> kszSet.Szamossaga Or Not entitySet.Unio(kszSet).Szamossaga = entitySet.Szamossaga Then
            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' Zero when no K_ENY service is attached. Otherwise it returns the clsKSzENY Osszeg, and the
    ''' DirectCast throws if the entry has another type.
    ''' </summary>
    Public ReadOnly Property dENYOsszeg() As Decimal
        Get
            Dim oENY As clsIgKulonSzolg = Me("K_ENY")
            If oENY Is Nothing Then
                Return 0D
            Else
                Return DirectCast(oENY, clsKSzENY).Osszeg
            End If
        End Get
    End Property

    ''' <summary>
    ''' The current K_UVT Osszeg, compared against the stored amount plus the fee in both change
    ''' checks.
    ''' </summary>
    Public ReadOnly Property dUVOsszeg() As Decimal
        Get
            Dim oUVT As clsIgKulonSzolg = Me("K_UVT")
            If oUVT Is Nothing Then
                Return 0D
            Else
                Return DirectCast(oUVT, clsKSzUVT).Osszeg
            End If
        End Get
    End Property

    ''' <summary>
    ''' Létrehozza az aktuális adatok alapján az entity tartalmát.
    ''' </summary>
    Public Function GetEntityForCopy(ByVal bUVMasol As Boolean) As NemzetkoziKuldemenyEntity
        Dim oKuldEntity As New NemzetkoziKuldemenyEntity
        With oKuldEntity
            .Alapszolgaltatas = Me.AlapSzolg.sSzolgId
            .EnyOsszeg = Me.dENYOsszeg
            .KezbHely = "HA"

            .Kulonszolgaltatasok = Me.listKulonszolgaltatasok
            ' Removing K_UVT here does not touch the shipment's own services, because
            ' listKulonszolgaltatasok returned a fresh set.
            If Not bUVMasol Then
                If .Kulonszolgaltatasok.Contains("K_UVT") Then
                    .Kulonszolgaltatasok.Remove("K_UVT")
                End If
                .UvOsszeg = 0D
            Else
                .UvOsszeg = Me.dEredetiUVOsszeg
            End If

            .Megjegyzes = msMegjegyzes
            .CimiratEmailStatusz = iEmailStatus
            .Suly = Me.Suly
            .KuldemenyKategoria = Me.KuldemenyKategoria
            .KuldemenyKategoriaMagyarazat = Me.KuldemenyKategoriaMagyarazat
            .KezbesithetetlensegRendelkezes = Me.KezbesithetetlensegRendelkezes
            .KezbesithetetlensegRendelkezesParameter = Me.KezbesithetetlensegRendelkezesParameter
            .KezbesithetetlensegRendelkezesSzallitasiMod = Me.KezbesithetetlensegRendelkezesSzallitasiMod

            ' Built after the possible K_UVT removal, so Szolgaltatasok agrees with
            ' Kulonszolgaltatasok.
            .Szolgaltatasok = String.Join(",", .Kulonszolgaltatasok.ToArray)
            .SzolgValtozat = Me.SzolgValtozat.sValtozatId
            .Tipus = .Alapszolgaltatas
            .CimzettPartnerKod = GetCimzett().sPartnerKod
            .CimzettNev = GetCimzett().Nev
            .CimzettSzervezet = GetCimzett().Szervezet
            .CimzettOrszag = GetCimzett().Orszag?.sOrszId
            .CimzettIrsz = GetCimzett().sIrsz
            .CimzettTelepules = GetCimzett().Telepules
            .CimzettCim = GetCimzett().Cim
            .CimzettEmail = GetCimzett().sEmail
            .CimzettTelefon = GetCimzett().sTelefon
            .CimzettFax = GetCimzett().sFax
            .Ugyfeladat1 = msUgyfelAdat1
            .Ugyfeladat2 = msUgyfelAdat2
            .EEloj = GetCimzett().iEE
            .EErt = GetFelado().iEE
            .Vamertek = mdVamertek
            .ExportEngedelyszam = msExportEngedelyszam
            .Valutanem = msValutanem
            .UtanvetelValutanem = msUtanvetelValutanem
            ' Read from the stored entity, so a copy requires Entity to be set.
            .EMSPrintPakk = Me.Entity.EMSPrintPakk
            .Vamadatok = New List(Of NemzetkoziKuldemenyVamadatEntity)
            ' Customs and document rows are copied from moEntity, not from the in-memory lists.
            ' The copy therefore reflects the last UpdateEntity, without Ids or parent links.
            For Each oVam In moEntity.Vamadatok
                Dim oVamadat As New NemzetkoziKuldemenyVamadatEntity
                oVamadat.AruErtek = oVam.AruErtek
                oVamadat.AruMegnevezes = oVam.AruMegnevezes
                oVamadat.AruMennyiseg = oVam.AruMennyiseg
                oVamadat.AruMennyisegEgysege = oVam.AruMennyisegEgysege
                oVamadat.NettoTomegMennyisegiEgyseg = oVam.NettoTomegMennyisegiEgyseg
                oVamadat.SzarmazasiOrszag = oVam.SzarmazasiOrszag
                oVamadat.VamTarifakod = oVam.VamTarifakod
                .Vamadatok.Add(oVamadat)
            Next

            .Dokumentumok = New List(Of NemzetkoziKuldemenyDokumentumEntity)
            For Each oDok In moEntity.Dokumentumok
                Dim oDokumentum As New NemzetkoziKuldemenyDokumentumEntity
                oDokumentum.DokumentumAzonositoSzam = oDok.DokumentumAzonositoSzam
                oDokumentum.DokumentumTipus = oDok.DokumentumTipus
                oDokumentum.NyomtatvanySzam = oDok.NyomtatvanySzam
                .Dokumentumok.Add(oDokumentum)
            Next
        End With
        Return oKuldEntity

    End Function

End Class
End Namespace
