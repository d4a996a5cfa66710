' Models a postal item that carries parcel dimensions, a delivery place, a post point name and
' extra services. The extra services are looked up through the base indexer by codes such as K_UVT
' or K_FNK. The public UpdateEntity writes this state into a KuldemenyEntity that belongs to a
' SzallitmanyEntity. It takes the Ragszam either from an inverse partner or from an ISorszamLock,
' and decides whether the address label and return receipt must be printed again by comparing the
' current values with those already stored on moEntity. GetEntityForCopy builds a detached entity
' from the same fields, and the remaining members classify sizes, validate pickup-point addressing
' and expose service values with defaults when a service is absent. Derived classes supply the
' delivery place, the identifier and the final entity update, and oSzallitmany must be set before
' UpdateEntity runs.
Imports System.Net.Mail
Imports System.Text

Imports ZallaZa.CommonLib
Imports Cimiratkitolto.Model
Imports ClsStr1

Namespace DralaTo
    ''' <summary>
    ''' Derived classes must implement SetKezbesitesHelye, UpdateAzonosito,
    ''' ValaszthatoKulonszolgEllenorzes and the parameterless UpdateEntity. The base logic calls
    ''' UpdateAzonosito before reading Azonosito and calls UpdateEntity() after all shared fields
    ''' are written, so derived code can rely on both orders.
    ''' </summary>
    Public MustInherit Class clsDALVORIXBase
        Inherits clsKuldemeny

        ''' <summary>
        ''' Holds the size category code produced by SetMeret. It is copied unchanged into
        ''' MeretKategoria on both saved and copied entities.
        ''' </summary>
        Protected msMeret As String = ""
        ''' <summary>
        ''' Every size check takes the delivery mode. For "RA", X and Z are sorted into a long side
        ''' and a short side while Y is checked on its own; for any other mode, only the largest
        ''' side and the sum of all three sides matter, so the order of X, Y and Z is irrelevant
        ''' there.
        ''' </summary>
        Structure MeretStruct

            Public MeretX As Integer
            Public MeretY As Integer
            Public MeretZ As Integer

            ''' <summary>
            ''' Returns False only when the item fits the smallest box for its mode. For RA with
            ''' X=100, Z=70, Y=150, the long side is 100 and the short side 70, so all three limits
            ''' hold and the result is False; any side over its limit gives True.
            ''' </summary>
            Public Function MinimumTerjedelmes(sKezbMod As String) As Boolean
                If sKezbMod = "RA" Then
                    Dim OldalX, OldalY As Integer
                    OldalX = Math.Max(MeretX, MeretZ)
                    OldalY = Math.Min(MeretX, MeretZ)
                    If OldalY <= 80 And OldalX <= 120 And MeretY <= 160 Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    ' Example: sides 90, 50 and 30 give a maximum of 90 and a sum of 170, so the
                    ' result is False; sides 90, 60 and 40 sum to 190, so the result is True.
                    Dim MaxMeret As Integer = Math.Max(MeretZ, Math.Max(MeretX, MeretY))
                    Dim Terfogat As Integer = MeretX + MeretY + MeretZ
                    If MaxMeret <= 100 And Terfogat <= 180 Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End Function

            ''' <summary>
            ''' For RA, IsTerjedelmes, IsEgyedi and IsExtra share the limits Y &lt;= 190 and short
            ''' side &lt;= 120, and split on the long side: up to 160, over 160 up to 200, and over
            ''' 200 up to 220. This means at most one of them is True for a given RA size.
            ''' </summary>
            Public Function IsExtra(sKezbMod As String) As Boolean
                If sKezbMod = "RA" Then
                    Dim OldalX, OldalY As Integer
                    OldalX = Math.Max(MeretX, MeretZ)
                    OldalY = Math.Min(MeretX, MeretZ)
                    If MeretY <= 190 And OldalY <= 120 And OldalX > 200 And OldalX <= 220 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Dim MaxMeret As Integer = Math.Max(MeretZ, Math.Max(MeretX, MeretY))
                    Dim MinMeret As Integer = Math.Min(MeretZ, Math.Min(MeretX, MeretY))
                    Dim Terfogat As Integer = MeretX + MeretY + MeretZ
                    ' Example: sides 380, 25 and 100 give a maximum of 380, a minimum of 25 and a
                    ' sum of 505, so the result is True. With a smallest side of 35 the result is
                    ' False, whatever the other sides are.
                    If MaxMeret <= 400 And MinMeret <= 30 And Terfogat <= 550 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End Function

            ''' <summary>
            ''' lTomeg is read only outside RA, where each size band also caps the weight; the RA
            ''' branch ignores it.
            ''' </summary>
            Public Function IsEgyedi(lTomeg As Long, sKezbMod As String) As Boolean
                If sKezbMod = "RA" Then
                    Dim OldalX, OldalY As Integer
                    OldalX = Math.Max(MeretX, MeretZ)
                    OldalY = Math.Min(MeretX, MeretZ)
                    If MeretY <= 190 And OldalY <= 120 And _
                                OldalX > 160 And OldalX <= 200 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Dim MaxMeret As Integer = Math.Max(MeretZ, Math.Max(MeretX, MeretY))
                    Dim Terfogat As Integer = MeretX + MeretY + MeretZ
                    ' The three bands do not overlap on MaxMeret, and the sum and weight limits
                    ' grow with the band. Example: sides 280, 40 and 20 (sum 340) with lTomeg
                    ' 15000 fall in the middle band and return True; the same sides with lTomeg
                    ' 25000 return False, and so does a MaxMeret of 240 or less.
                    If (MaxMeret > 240 And MaxMeret <= 250 And Terfogat <= 300) _
                        Or (MaxMeret > 250 And MaxMeret <= 300 And Terfogat <= 350 And lTomeg <= 20000) _
                        Or (MaxMeret > 300 And MaxMeret <= 500 And Terfogat <= 550 And lTomeg <= 10000) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End Function

            ''' <summary>
            ''' True only for the band between the two boxes: inside the outer limits but not inside
            ''' the MinimumTerjedelmes box. For RA this is long side &lt;= 160, short side &lt;= 120
            ''' and Y &lt;= 190, minus the 120/80/160 box.
            ''' </summary>
            Public Function IsTerjedelmes(sKezbMod As String) As Boolean
                If sKezbMod = "RA" Then
                    Dim OldalX, OldalY As Integer
                    OldalX = Math.Max(MeretX, MeretZ)
                    OldalY = Math.Min(MeretX, MeretZ)
                    If OldalX <= 160 And OldalY <= 120 And MeretY <= 190 Then
                        If OldalY <= 80 And OldalX <= 120 And MeretY <= 160 Then
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return False
                    End If
                Else
                    Dim MaxMeret As Integer = Math.Max(MeretZ, Math.Max(MeretX, MeretY))
                    Dim Terfogat As Integer = MeretX + MeretY + MeretZ
                    ' Outside RA, example: sides 200, 50 and 40 give a maximum of 200 and a sum of
                    ' 290. That is inside 240/300 but not inside 100/180, so the result is True.
                    ' For sides up to 100 with a sum up to 180 the inner check returns False.
                    If Terfogat <= 300 And MaxMeret <= 240 Then
                        If MaxMeret <= 100 And Terfogat <= 180 Then
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return False
                    End If
                End If
            End Function
        End Structure

        '7/2015-es MPK csomósításos átalakítás miatt. A mezők feltöltéséhez mindenhol ez legyen használva.
        Enum eIgKszolgListaTipus
            ''' <summary>
            ''' The numeric values start at 1, so a zero-initialised variable of this type matches
            ''' none of the members.
            ''' </summary>
            eKSzolgId = 1
            eKszolgKod = 2
            eKszolgRovKod = 3
            eKszolgNev = 4
        End Enum

        ''' <summary>
        ''' Starts at all zeros and is replaced by SetMeret. UpdateEntity and GetEntityForCopy copy
        ''' its three sides into MeretX, MeretY and MeretZ.
        ''' </summary>
        Private mStructMeret As New MeretStruct With {.MeretX = 0, .MeretY = 0, .MeretZ = 0}

        'Ezek csak a "CimiratKitoltes"-hez kellenek, ill. az E-mail küldéshez
        Private msUgyfelAdat1 As String = ""
        Private msUgyfelAdat2 As String = ""
        Private msMegjegyzes As String = ""
        ''' <summary>
        ''' Passed into CimiratEmailStatusz when a new entity is created, and on every later save or
        ''' copy.
        ''' </summary>
        Private iEmailStatus As Integer = 0

        ''' <summary>
        ''' Exposed only through bIsCimiratEmailKuldes; the save and copy methods here never read
        ''' it.
        ''' </summary>
        Private mbIsCimiratEmailKuldes As Boolean

        ''' <summary>
        ''' Read by SetTelvoTia, ValaszthatoOrzIdok and the reprint check, and written to KezbHely,
        ''' so derived classes must set it in SetKezbesitesHelye before those run.
        ''' </summary>
        Protected msKezbesitesHelye As String
        Friend msTelvoTia As String = ""
        Protected msAzonosito As String = ""

        Protected moSzallitmany As IMPLSzallitmany
        ''' <summary>
        ''' Nothing until the first UpdateEntity call creates it. An Id of 0 marks an entity that
        ''' has not been saved, and several checks treat that case like a missing entity.
        ''' </summary>
        Protected Friend moEntity As KuldemenyEntity

        'Ezek csak inverznél kellenek:
        Private moInverzKapcsolodoKuldemenye As clsDALVORIXBase
        ''' <summary>
        ''' Links two inverse items. The partner holds this item's reference and the partner's own
        ''' flag says it is the linked one; UpdateEntity copies the partner's Entity.Ragszam instead
        ''' of drawing a new number.
        ''' </summary>
        Private mbInverzApa As Boolean

        ''' <summary>
        ''' Called last by the public UpdateEntity, after every shared field has been written to
        ''' moEntity.
        ''' </summary>
        Protected Friend MustOverride Sub UpdateEntity()

        Public MustOverride Function SetKezbesitesHelye(sKezbHely As String) As String

        ''' <summary>
        ''' Must refresh Azonosito from the given number. UpdateEntity reads Azonosito right after
        ''' calling it.
        ''' </summary>
        Public MustOverride Function UpdateAzonosito(iSorszam As Long) As String

        Private mbSzallitmanyKezelt As Boolean = False

        ''' <summary>
        ''' Stored on the entity only when getDijTipus is not "DARAB". A change in the stored result
        ''' triggers a label reprint.
        ''' </summary>
        Public Property bSzallitmanyKezelt As Boolean    'Csomagautomatás küldemény
            Get
                Return mbSzallitmanyKezelt
            End Get
            Set(ByVal value As Boolean)
                mbSzallitmanyKezelt = value
            End Set
        End Property

        Public Property bInverzApa As Boolean
            Get
                Return mbInverzApa
            End Get
            Set(ByVal value As Boolean)
                mbInverzApa = value
            End Set
        End Property

        ''' <summary>
        ''' The setter keeps bInverzApa on the linked item in step with the link. Assigning an item
        ''' marks it; assigning Nothing clears the flag on the item previously held. Replacing one
        ''' item with another marks only the new one.
        ''' </summary>
        Public Property oInverzKapcsolodoKuldemenye As clsDALVORIXBase
            Get
                oInverzKapcsolodoKuldemenye = moInverzKapcsolodoKuldemenye
            End Get
            Set(ByVal value As clsDALVORIXBase)
                If value Is Nothing Then
                    If moInverzKapcsolodoKuldemenye IsNot Nothing Then
                        moInverzKapcsolodoKuldemenye.bInverzApa = False
                    End If
                Else
                    value.bInverzApa = True
                End If
                moInverzKapcsolodoKuldemenye = value
            End Set
        End Property

        ''' <summary>
        ''' True only when both the K_INV and K_CSA services are present on the item.
        ''' </summary>
        Public Function isCsereInverz() As Boolean
            Return Me("K_INV") IsNot Nothing AndAlso Me("K_CSA") IsNot Nothing
        End Function

        Public Property bIsCimiratEmailKuldes As Boolean
            Set(ByVal value As Boolean)
                mbIsCimiratEmailKuldes = value
            End Set
            Get
                bIsCimiratEmailKuldes = mbIsCimiratEmailKuldes
            End Get
        End Property

        Property sUgyfelAdat1 As String
            Set(ByVal value As String)
                msUgyfelAdat1 = value
            End Set
            Get
                sUgyfelAdat1 = msUgyfelAdat1
            End Get
        End Property

        Property sUgyfelAdat2 As String
            Set(ByVal value As String)
                msUgyfelAdat2 = value
            End Set
            Get
                sUgyfelAdat2 = msUgyfelAdat2
            End Get
        End Property


        Property sMegjegyzes As String
            Set(ByVal value As String)
                msMegjegyzes = value
            End Set
            Get
                sMegjegyzes = msMegjegyzes
            End Get
        End Property


        Property EmailStatus As Integer
            Get
                Return iEmailStatus
            End Get
            Set(value As Integer)
                iEmailStatus = value
            End Set
        End Property

        ReadOnly Property Azonosito As String
            Get
                Return msAzonosito
            End Get
        End Property

        Property oSzallitmany As IMPLSzallitmany
            Get
                oSzallitmany = moSzallitmany
            End Get
            Set(ByVal value As IMPLSzallitmany)
                moSzallitmany = value
            End Set
        End Property

        ''' <summary>
        ''' Base items always count as leaders; derived classes may override this.
        ''' </summary>
        Public Overridable ReadOnly Property isVezer() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Defaults to the item's own Suly. Overrides can return a weight for the whole shipment
        ''' instead.
        ''' </summary>
        Public Overridable ReadOnly Property dSzallitmanySuly() As Decimal
            Get
                Return Me.Suly
            End Get
        End Property

        Public Overridable ReadOnly Property iOsszesitettRaklapDarabszam() As Long
            Get
                Return 0
            End Get
        End Property

        Public Property Entity() As KuldemenyEntity
            Get
                Return moEntity
            End Get
            Set(ByVal value As KuldemenyEntity)
                moEntity = value
            End Set
        End Property

        ''' <summary>
        ''' Gives two sentinel values above any positive Id: Long.MaxValue when no entity exists and
        ''' Long.MaxValue - 1 for an unsaved entity. Callers can tell the three states apart from
        ''' the number alone.
        ''' </summary>
        Public ReadOnly Property EntityId() As Long
            Get
                If moEntity Is Nothing Then
                    Return Long.MaxValue
                ElseIf moEntity.Id = 0 Then
                    Return Long.MaxValue - 1
                Else
                    Return moEntity.Id
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string on success, or the exception message when no serial number could
        ''' be drawn. xoSzallitmany must already hold a Feladojegyzek, and oSzallitmany must be set,
        ''' because both are read without checks.
        ''' </summary>
        Public Function UpdateEntity(xoSzallitmany As SzallitmanyEntity, ByRef xoLock As ISorszamLock) As String
            Dim iCimNyomt As Integer = 0
            Dim iTertNyomt As Integer = 0
            Dim bDoModify As Boolean = False
            Dim bUjDummySorszamotKapott As Boolean = False
            ' A new entity is added to the shipment's list before a number is drawn. If the draw
            ' then fails, the entity stays in that list with its default field values.
            If moEntity Is Nothing Then
                moEntity = New KuldemenyEntity
                moEntity.CimiratEmailStatusz = iEmailStatus
                xoSzallitmany.Kuldemenyek.Add(moEntity)
                bDoModify = True
            ElseIf moEntity.Id = 0 Then
                bDoModify = True
            Else
                ' For a saved entity, the print statuses start from their stored values. Status 1
                ' is raised to 2 only when the matching reprint check finds a change; other values
                ' are carried through.
                iTertNyomt = moEntity.TertivevenyStatusz
                iCimNyomt = moEntity.CimiratNyomtatasiStatusz
                bUjDummySorszamotKapott = moEntity.isDummySorszam
                iEmailStatus = Me.iEmailStatus
                If moEntity.CimiratNyomtatasiStatusz = 1 AndAlso CimiratNyomtatasSzukseges() Then
                    iCimNyomt = 2
                    bDoModify = True
                    If oSzallitmany IsNot Nothing AndAlso oSzallitmany.isVezer(Me) Then
                        ' When the leader of a shipment-managed group needs its label reprinted,
                        ' every sibling entity with status 1 is raised to 2 as well.
                        If moEntity.IsSzallitmanyKezelt Then
                            'emeljük az összes újranyomtatásra.
                            For Each xoK As KuldemenyEntity In xoSzallitmany.Kuldemenyek
                                If xoK.CimiratNyomtatasiStatusz = 1 Then
                                    xoK.CimiratNyomtatasiStatusz = 2
                                End If
                            Next
                        End If
                    End If
                End If
                If moEntity.TertivevenyStatusz = 1 AndAlso TertivevenyNyomtatasSzukseges() Then
                    iTertNyomt = 2
                End If
                ' A stored dummy serial number is replaced as soon as the lock can give a real
                ' one, because bDoModify sends control to AktualisSorszamElhasznal.
                If moEntity.isDummySorszam AndAlso Not xoLock.bIsDummy Then
                    bDoModify = True
                End If
            End If
            Dim lRagszam As Int64 = 0
            If bDoModify Then
                ' An inverse item with a partner always reuses the partner's Ragszam and never
                ' draws from the lock. If that number differs from the stored one, a label already
                ' at status 1 is raised to 2.
                If isInverz() AndAlso oInverzKapcsolodoKuldemenye IsNot Nothing Then
                    lRagszam = oInverzKapcsolodoKuldemenye.Entity.Ragszam
                    If iCimNyomt = 1 Then
                        If lRagszam <> moEntity.Ragszam Then
                            iCimNyomt = 2
                        End If
                    End If
                Else
                    ' Draws exactly one number from the lock. The lock's bIsDummy state at that
                    ' moment is stored with the entity, so the next save can replace a dummy
                    ' number.
                    Try
                        lRagszam = xoLock.AktualisSorszamElhasznal(1)
                        bUjDummySorszamotKapott = xoLock.bIsDummy
                    Catch ex As Exception
                        Return ex.Message
                    End Try
                End If
            Else
                ' When nothing changed, a non-inverse item keeps its stored Ragszam and the lock
                ' is not touched.
                If isInverz() AndAlso oInverzKapcsolodoKuldemenye IsNot Nothing Then
                    lRagszam = oInverzKapcsolodoKuldemenye.Entity.Ragszam
                    If iCimNyomt = 1 Then
                        If lRagszam <> moEntity.Ragszam Then
                            iCimNyomt = 2
                        End If
                    End If
                Else
                    lRagszam = moEntity.Ragszam
                End If
            End If
            UpdateAzonosito(lRagszam)

            If Not Azonosito Is Nothing Then
                If Not moEntity.Azonosito Is Nothing Then
                    ' Runs before Ragszam and Azonosito are written back, so the query still
                    ' matches the old number. Inverse siblings on the same Feladojegyzek are
                    ' marked for reprint when the first 13 characters of the identifier change.
                    If Azonosito.Substring(0, 13) <> moEntity.Azonosito.Substring(0, 13) Then

                        'A csere pár másik párját is meg kell jelölni nyomtatásra:
                        For Each xoK In moEntity.Feladojegyzek.Kuldemenyek.Where(Function(k) k.Ragszam = moEntity.Ragszam AndAlso k.IsInverz AndAlso k.CimiratNyomtatasiStatusz = 1)
                            xoK.CimiratNyomtatasiStatusz = 2
                        Next
                    End If
                End If
            End If
            UpdateAzonosito(lRagszam)

            With moEntity
                ' FizDij_ must be read before FizAlapdij. With K_BER present, reading FizDij_
                ' overwrites FizAlapdij with Alapdij, and AlapDij below then stores that value.
                .FizDij = FizDij_
                .AlapDij = FizAlapdij
                .KulonDij = FizKulonDij
                .Alapszolgaltatas = AlapSzolg.sSzolgId
                .Azonosito = Azonosito
                .CimadatMegnevezes = msTelvoTia

                .CimiratNyomtatasiStatusz = iCimNyomt
                .TertivevenyStatusz = iTertNyomt
                .CimiratEmailStatusz = iEmailStatus

                .CimzettEmail = GetCimzett.sEmail
                .CimzettHazszam = GetCimzett.Hazszam
                .CimzettIrsz = GetCimzett.sIrsz
                .CimzettKozterulet = GetCimzett.Utca
                .CimzettKozteruletJelleg = GetCimzett.KozteruletTipusa
                .CimzettNev = GetCimzett.Nev
                .CimzettPartnerKod = GetCimzett.sPartnerKod
                .CimzettTelefon = GetCimzett.sTelefon
                .CimzettTelepules = GetCimzett.Telepules

                .DijTipus = Me.getDijTipus
                .EEloj = GetCimzett.iEE
                .EErt = GetFelado.iEE
                .DFixNapiKezb = sFixNapiKezbesitesDatuma
                .EnyOsszeg = dENYOsszeg
                .Feladojegyzek = xoSzallitmany.Feladojegyzek
                .FeladojegyzekId = xoSzallitmany.Feladojegyzek.Id
                .IdoAblak = sIdoablak
                .IsFizDijalNoveltUv = bFizdijjalNoveltUV
                .EUtDij = dEUtDij
                .EUtDijSzazalek = iEUtDijSzazalek
                .SzallitasiDij = dSzallitasiDij
                .IsInverz = isInverz()
                .IsCsereInverz = isCsereInverz()
                ' Items with fee type "DARAB" are never stored as shipment-managed, whatever
                ' bSzallitmanyKezelt holds.
                .IsSzallitmanyKezelt = mbSzallitmanyKezelt AndAlso Me.getDijTipus <> "DARAB"
                .KezbHely = msKezbesitesHelye
                .KezbIdo = KezbIdo
                .KezelesiMod = KezelesiMod
                .Kulonszolgaltatasok = listKulonszolgaltatasok
                .Megjegyzes = msMegjegyzes
                .MeretKategoria = msMeret
                .MeretX = mStructMeret.MeretX
                .MeretY = mStructMeret.MeretY
                .MeretZ = mStructMeret.MeretZ
                .OrzIdo = Me.OrzIdo
                .Ragszam = lRagszam
                .isDummySorszam = bUjDummySorszamotKapott
                .Suly = Me.Suly
                .Szallitmany = xoSzallitmany
                .SzallitmanyId = xoSzallitmany.Id
                .Szolgaltatasok = String.Join(",", .Kulonszolgaltatasok.ToArray)
                .SzolgValtozat = Me.SzolgValtozat.sValtozatId
                .Tipus = .Alapszolgaltatas
                .Ugyfeladat1 = msUgyfelAdat1
                .Ugyfeladat2 = msUgyfelAdat2
                .UvOsszeg = dEredetiUVOsszeg
                ' VezerId points at the leader's entity only for a non-empty fee type other than
                ' "DARAB", and relies on getVezer returning an item whose entity exists. Every
                ' other case stores 0.
                If Me.getDijTipus <> "DARAB" And Me.getDijTipus <> "" Then
                    .VezerId = moSzallitmany.getVezer(Me).Entity.Id
                Else
                    .VezerId = 0
                End If

                .IsExtra = False    'Valószínűleg sosem használjuk.
                .SzallitmanySorszam = moSzallitmany.SzallitmanySorszam

                .Hulladek = sEWCKod
            End With
            ' Lets the derived class write its own fields once the shared ones are final.
            Call UpdateEntity()
            Return ""
        End Function

        ''' <summary>
        ''' Builds a detached entity with no Id, Ragszam, Azonosito, address name or shipment link,
        ''' and never adds it to a list. listKulonszolgaltatasok returns a new set on each read, so
        ''' removing K_UVT from the copy leaves this item's services unchanged.
        ''' </summary>
        Public Function GetEntityForCopy(bUVMasol As Boolean) As KuldemenyEntity
            Dim xoKuldemeny As New KuldemenyEntity

            With xoKuldemeny
                .Alapszolgaltatas = Me.AlapSzolg.sSzolgId
                .EnyOsszeg = dENYOsszeg
                .IdoAblak = sIdoablak
                .KezbHely = msKezbesitesHelye
                .KezbIdo = KezbIdo
                .KezelesiMod = Me.KezelesiMod
                .Kulonszolgaltatasok = listKulonszolgaltatasok
                ' Without cash-on-delivery copying, the K_UVT service and its amount are dropped.
                ' The service variants V_UZL_2 and V_NET_2 are also lowered to their _1 forms
                ' further down.
                If Not bUVMasol Then
                    .Kulonszolgaltatasok.Remove("K_UVT")
                    .UvOsszeg = 0
                Else
                    .UvOsszeg = Me.dEredetiUVOsszeg
                    If Me("K_UVT") IsNot Nothing Then
                        ' The fee-increased flag survives the copy only for A_176_NET and
                        ' A_176_NKP. The fee parts EUtDij and SzallitasiDij are always zeroed and
                        ' only the percentage is kept.
                        If Me.AlapSzolg.sSzolgId = "A_176_NET" Or Me.AlapSzolg.sSzolgId = "A_176_NKP" Then
                            .IsFizDijalNoveltUv = CType(Me("K_UVT"), clsKSzUVT).bFizdijjalNoveltUV
                        Else
                            .IsFizDijalNoveltUv = False
                        End If
                        .EUtDij = 0
                        .EUtDijSzazalek = CType(Me("K_UVT"), clsKSzUVT).iEUtDijSzazalek
                        .SzallitasiDij = 0
                    End If
                End If
                .Megjegyzes = msMegjegyzes
                .CimiratEmailStatusz = iEmailStatus
                .MeretKategoria = msMeret
                .MeretX = mStructMeret.MeretX
                .MeretY = mStructMeret.MeretY
                .MeretZ = mStructMeret.MeretZ
                .OrzIdo = Me.OrzIdo
                .Suly = Me.Suly
                .Szolgaltatasok = String.Join(",", .Kulonszolgaltatasok.ToArray)
                .SzolgValtozat = Me.SzolgValtozat.sValtozatId
                If Not bUVMasol AndAlso .SzolgValtozat = "V_UZL_2" Then .SzolgValtozat = "V_UZL_1"
                If Not bUVMasol AndAlso .SzolgValtozat = "V_NET_2" Then .SzolgValtozat = "V_NET_1"
                .Tipus = .Alapszolgaltatas
                .Ugyfeladat1 = msUgyfelAdat1
                .Ugyfeladat2 = msUgyfelAdat2
                .EEloj = GetCimzett.iEE
                .EErt = GetFelado.iEE
                .CimzettEmail = GetCimzett.sEmail
                .CimzettTelefon = GetCimzett.sTelefon
                .CimzettPartnerKod = GetCimzett.sPartnerKod
                .DFixNapiKezb = sFixNapiKezbesitesDatuma
                .Hulladek = sHulladekEWC
                .IsCsereInverz = isCsereInverz()
            End With
            Return xoKuldemeny
        End Function

        ''' <summary>
        ''' True when the default services include K_UVT, its BizTipus is "UV_AT" and no Szamlaszam
        ''' is filled in.
        ''' </summary>
        Overridable ReadOnly Property bKellSzamlaszam As Boolean
            Get
                If AlapertKSzolgok.Eleme("K_UVT") AndAlso CType(Me("K_UVT"), clsKSzUVT).BizTipus = "UV_AT" AndAlso CType(Me("K_UVT"), clsKSzUVT).Szamlaszam = "" Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property


        ''' <summary>
        ''' Returns an empty string when the computed category is one of the MERETNET list codes,
        ''' otherwise a resource message. The new sizes are stored before validation, so they stay
        ''' on the item even when an error is returned.
        ''' </summary>
        Public Function SetMeret(ByRef structMeret As MeretStruct) As String
            Dim sMeretKategoria As String = ""
            Try
                mStructMeret = structMeret
                sMeretKategoria = clsPBFGlobal.GetMeret(structMeret.MeretX, structMeret.MeretY, structMeret.MeretZ)
            Catch e As Exception
                ' The Finally block still runs after this Return, so a failed GetMeret leaves
                ' msMeret empty while mStructMeret already holds the new sizes.
                If sKezbesitesHelye = "CS" Then
                    Return clsResManager.GetString(125)
                Else
                    Return clsResManager.GetString(56)
                End If
            Finally
                msMeret = sMeretKategoria
            End Try
            ' Membership is decided by an exact match of sKod against the computed category. An
            ' empty category matches only an empty code.
            For Each sOpt As sclsBOFelsorolasok In clsPBFGlobal.ValasztoListaElemek("MERETNET").Values
                If sOpt.sKod = sMeretKategoria Then
                    msMeret = sMeretKategoria
                    mStructMeret = structMeret
                    Return ""
                End If
            Next
            Return clsResManager.GetString(56)
        End Function

        Public ReadOnly Property KezbesitesHelye() As String
            Get
                KezbesitesHelye = msKezbesitesHelye
            End Get
        End Property
        Public ReadOnly Property TelvoTiaNev() As String
            Get
                TelvoTiaNev = msTelvoTia
            End Get
        End Property

        ''' <summary>
        ''' Post point names are required only for the places PP, PM and CS, with at most 100
        ''' characters. For any other place the name is cleared. On error the previous name is kept.
        ''' </summary>
        Overridable Function SetTelvoTia(sPPNev As String) As String
            Dim sRet As String = ""
            If sKezbesitesHelye = "PP" Or sKezbesitesHelye = "PM" Or sKezbesitesHelye = "CS" Then
                'Telvotia 
                If sPPNev <> "" Then
                    If sPPNev.Length > 100 Then
                        sRet = clsResManager.GetString(57) 'Túl hosszú a telvotia megnevezése"
                    Else
                        msTelvoTia = sPPNev
                    End If
                Else
                    sRet = clsResManager.GetString(58) 'Nincs megadva telvotia"
                End If
            Else
                msTelvoTia = ""
            End If
            Return sRet
        End Function

        Overridable Function SetOrzido(newValue As String) As String
            Return ""
        End Function

        ''' <summary>
        ''' Does nothing when the item has no K_UVT. The percentage is written only when the flag is
        ''' switched on, so switching it off keeps the old percentage.
        ''' </summary>
        Public Sub SetFizDijjalNoveltUV(xIsFizDijjalNoveltUV As Boolean, xEUtDijSzazalek As Integer)
            Dim xoUVT As clsKSzUVT = CType(Me("K_UVT"), clsKSzUVT)
            If xoUVT IsNot Nothing Then
                xoUVT.bFizdijjalNoveltUV = xIsFizDijjalNoveltUV
                If xIsFizDijjalNoveltUV Then xoUVT.iEUtDijSzazalek = xEUtDijSzazalek
            End If
        End Sub

        Public ReadOnly Property sKezbesitesHelye() As String
            Get
                Return msKezbesitesHelye
            End Get
        End Property

        Public Function ValaszthatoOrzIdok() As String
            ' The parameter name is built from the delivery place, for example "orz_ido_PP". All
            ' spaces are removed from the returned value.
            Return Replace(clsPBFGlobal.gcolAlapSzolgok(Me.AlapSzolg.sSzolgId).GetParam("orz_ido_" & sKezbesitesHelye), " ", "")
        End Function

        ''' <summary>
        ''' Returns DateTime.MinValue when the item has no K_FNK service.
        ''' </summary>
        Public Function dtFixNapiKezbesites() As DateTime
            If Me("K_FNK") IsNot Nothing Then
                Return CType(Me("K_FNK"), clsKSzFNK).dtKezbesitesNapja
            Else
                Return DateTime.MinValue
            End If
        End Function

        Public Function sErtekNyilvanitas() As String
            If Me("K_ENY") IsNot Nothing Then
                Return CType(Me("K_ENY"), clsKSzENY).sErtek
            Else
                Return ""
            End If
        End Function

        Public Function sUVOsszeg() As String
            If Me("K_UVT") IsNot Nothing Then
                Return CType(Me("K_UVT"), clsKSzUVT).sErtek
            Else
                Return ""
            End If
        End Function

        Public MustOverride Function ValaszthatoKulonszolgEllenorzes(ByRef xoKsz As clsKulonszolg) As Boolean

        ''' <summary>
        ''' Example: with the flag set, FizDij_ 1000, original cash-on-delivery amount 5000 and
        ''' EUtDij 200, the result is 6200. Reading FizDij_ here has the same K_BER side effect on
        ''' FizAlapdij.
        ''' </summary>
        Overridable ReadOnly Property dSzallitasiDij() As Decimal
            Get
                If bFizdijjalNoveltUV Then
                    Return FizDij_ + dEredetiUVOsszeg + dEUtDij
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' The percentage is applied to FizAlapdij and rounded by VegosszegKerekit. For example,
        ''' 2000 at 1.5 percent gives 30 before rounding.
        ''' </summary>
        Function dEUtDijSzamitas(xEUtDijSzazalek As Double) As Decimal
            Return clsPBFGlobal.VegosszegKerekit(FizAlapdij * xEUtDijSzazalek * 0.01)
        End Function

        ReadOnly Property iEUtDijSzazalek() As Double
            Get
                Dim xKSZ = Me("K_UVT")
                If xKSZ Is Nothing Then Return 0
                Return CType(xKSZ, clsKSzUVT).iEUtDijSzazalek
            End Get
        End Property

        ReadOnly Property sIdoablak() As String
            Get
                Dim xoKsz As clsIgKulonSzolg = Me("K_IDA")
                If xoKsz Is Nothing Then
                    Return ""
                Else
                    Return CType(xoKsz, clsKSzIda).IdoAblak
                End If
            End Get
        End Property

        ReadOnly Property sHulladekEWC() As String
            Get
                Dim xoKsz As clsIgKulonSzolg = Me("K_HUL")
                If xoKsz Is Nothing Then
                    Return ""
                Else
                    Return CType(xoKsz, clsKSzHUL).sEWCKod
                End If
            End Get
        End Property

        ''' <summary>
        ''' Builds a new set on each read, so callers may change it freely. Duplicate service ids
        ''' collapse into one entry.
        ''' </summary>
        ReadOnly Property listKulonszolgaltatasok() As HashSet(Of String)
            Get
                Dim xColKSZK As New HashSet(Of String)
                For Each oKsz As clsIgKulonSzolg In IgenybevettKSzolgok.Values
                    xColKSZK.Add(oKsz.KulonSzolg.sKSzolgId)
                Next
                Return xColKSZK
            End Get
        End Property

        ReadOnly Property OrzIdo As String
            Get
                Dim sOrzido As String = ""
                ' Any exception while reading K_ORZ is swallowed, and the property returns an
                ' empty string.
                Try
                    If Me("K_ORZ") IsNot Nothing Then
                        sOrzido = Me("K_ORZ").sErtek
                    End If
                Catch ex As Exception
                End Try
                Return sOrzido
            End Get
        End Property
        ReadOnly Property KezbIdo As String 'Kézbesítési idő
            Get
                If Me("K_IDO") IsNot Nothing Then
                    Return "1"  '"Délelőtt"
                Else
                    Return "2"  '"Délután"
                End If
            End Get
        End Property

        ReadOnly Property Meret As String
            Get
                Meret = msMeret
            End Get
        End Property

        ''' <summary>
        ''' The delivery place is set before the post point name because SetTelvoTia checks it.
        ''' Both return values are dropped here.
        ''' </summary>
        Sub SetCimadat(xoCimadat As clsSzallitmanyCimadat)
            GetCimzett().Nev = xoCimadat.sNev
            GetCimzett.SetIranyitoszam(xoCimadat.sIrsz)
            GetCimzett.Telepules = xoCimadat.sTelepules
            GetCimzett.Utca = xoCimadat.sKozteruletNev
            GetCimzett.KozteruletTipusa = xoCimadat.sKozteruletJelleg
            GetCimzett.Hazszam = xoCimadat.sHazszam
            SetKezbesitesHelye(xoCimadat.sKezbesitesHelye)
            SetTelvoTia(xoCimadat.sTelvoTiaNev)
        End Sub


        ''' <summary>
        ''' Only CS, PP and PM are checked, and a missing addressee passes. The result is an empty
        ''' string or a resource message.
        ''' </summary>
        Public Function CheckCsomagautomataCimzes(sKezbHely As String) As String
            If sKezbHely <> "CS" And sKezbHely <> "PP" And sKezbHely <> "PM" Then
                Return ""
            End If
            Dim oCimzesAdatok As clsCim = GetCimzett()
            If oCimzesAdatok Is Nothing Then
                Return ""
            End If


            If sKezbHely = "CS" Then
                ' CS needs both an email and a phone number, while PP and PM below need at least
                ' one of the two.
                If String.IsNullOrEmpty(oCimzesAdatok.sEmail) Or String.IsNullOrEmpty(oCimzesAdatok.sTelefon) Then
                    Return clsResManager.GetString(128) 'Csomagautomata esetén a címzése nem lehet üres és meg kell adni email vagy telefonszámot!"
                End If
            ElseIf sKezbHely = "PP" Then
                If String.IsNullOrEmpty(oCimzesAdatok.sEmail) And String.IsNullOrEmpty(oCimzesAdatok.sTelefon) Then
                    Return clsResManager.GetString(138) 'Telvotia esetén a címzése nem lehet üres és meg kell adni email vagy telefonszámot!"
                End If
            ElseIf sKezbHely = "PM" Then
                If String.IsNullOrEmpty(oCimzesAdatok.sEmail) And String.IsNullOrEmpty(oCimzesAdatok.sTelefon) Then
                    Return clsResManager.GetString(139) 'Postamegállóhely esetén a címzése nem lehet üres és meg kell adni email vagy telefonszámot!"
                End If
            End If
            ' Only the digits of the phone number are kept. Example: "+36 30 123 4567" becomes
            ' "36301234567".
            If Not String.IsNullOrEmpty(oCimzesAdatok.sTelefon) Then
                Dim sTelSzam As String = ""
                For Each szjegy As Char In oCimzesAdatok.sTelefon
                    If Char.IsDigit(szjegy) Then sTelSzam += szjegy
                Next
                ' A leading "00" is accepted only as "0036"; any other international prefix is
                ' rejected at once.
                If sTelSzam.StartsWith("00") AndAlso Not sTelSzam.StartsWith("0036") Then Return clsResManager.GetString(140) 'Nem megfelelő a telefonszámában a körzetszám! - "00"-overziókódot csak Magyarország esetén használhat!
                ' Only one prefix is stripped. "0036" is not matched by the first two tests, so it
                ' reaches the third. Example: "36301234567" becomes "301234567".
                If sTelSzam.StartsWith("36") Then
                    sTelSzam = sTelSzam.Remove(0, 2)
                ElseIf sTelSzam.StartsWith("06") Then
                    sTelSzam = sTelSzam.Remove(0, 2)
                ElseIf sTelSzam.StartsWith("0036") Then
                    sTelSzam = sTelSzam.Remove(0, 4)
                End If
                ' At least two digits must remain after the prefix so the area code can be cut
                ' off.
                If sTelSzam.Length < 2 Then Return clsResManager.GetString(140)
                Dim korzetszam As String = ""
                ' A leading 1 gives a one-digit area code; any other start gives two digits.
                ' Example: "301234567" yields "(30)".
                If sTelSzam.StartsWith("1") Then
                    korzetszam = "(" + sTelSzam.Substring(0, 1) + ")"
                    sTelSzam = sTelSzam.Remove(0, 1)
                Else
                    korzetszam = "(" + sTelSzam.Substring(0, 2) + ")"
                    sTelSzam = sTelSzam.Remove(0, 2)
                End If
                ' Only the area codes 20, 30, 50, 70, 21 and 31 pass. A number such as "06 1 234
                ' 5678" gives "(1)" and is rejected.
                If Not korzetszam.StartsWith("(20)") And Not korzetszam.StartsWith("(30)") And Not korzetszam.StartsWith("(50)") And Not korzetszam.StartsWith("(70)") And Not korzetszam.StartsWith("(21)") And Not korzetszam.StartsWith("(31)") Then Return clsResManager.GetString(140) 'Nem megfelelő a telefonszámában a körzetszám! - Nem létező körzetszámot adtak meg!"
            End If
            Return ""
        End Function

        ''' <summary>
        ''' True forces a return-receipt reprint. A missing or unsaved entity, or a shipment that
        ''' asks for a label reprint, always forces it.
        ''' </summary>
        Private Function TertivevenyNyomtatasSzukseges() As Boolean
            If moEntity Is Nothing Then
                Return True
            ElseIf moEntity.Id = 0 Then
                Return True
            ElseIf moSzallitmany.CimiratNyomtatasSzukseges() = True Then
                Return True
            ElseIf dUVOsszeg <> moEntity.UvOsszeg + If(moEntity.IsFizDijalNoveltUv, moEntity.FizDij + moEntity.EUtDij, 0) Then
                ' The stored amount is rebuilt as UvOsszeg plus, when the stored fee-increased
                ' flag is set, FizDij and EUtDij. Any difference from the current dUVOsszeg forces
                ' a reprint.
                Return True
            Else
                'még hátravan az összes egyéb KSZ megnézése. Ha redundáns KSZ van a kuldeményben vagy hiányzik, akkor szükséges a tértivevény újranyomtatása
                'Ezekhez lekérdezem a kellő KSZK-kat, és meghagyom csak a KSZIdk-át.
                Dim xListKSZK As New clsHalmaz("K_UVT,K_SKZ")
                '      *** és azokat a KSZ - ket látandó, amelyek jelen esetben NEM (!!!) befolyásolják a cimiratot ***
                Dim xListKSZK2 As New clsHalmaz("K_UVT,K_SKZ")
                ' The stored Szolgaltatasok string and the current service ids are both passed
                ' through Metszet with the list "K_UVT,K_SKZ" before they are compared.
                Dim xKSZK As New clsHalmaz(","c)
                xKSZK.ErtekStr = moEntity.Szolgaltatasok
                xKSZK = xKSZK.Metszet(xListKSZK)
                'Ahhoz, hogy a címirat menjen, az kell, hogy a kuldemeny pont azokat a KSZ - ket tartalmazza, amelyekre a cimirat vonatkozik
                Dim xKSZKKeres As New clsHalmaz(","c)

                xKSZKKeres.ErtekStr = String.Join(",", listKulonszolgaltatasok.ToArray)

                xKSZKKeres = xKSZKKeres.Metszet(xListKSZK2)
                '*** a kuldemeny UV-ja elterhet a kuldemeny uv-játol ***
                If xKSZK.Szamossaga <> xKSZKKeres.Szamossaga Or xKSZK.Unio(xKSZKKeres).Szamossaga <> xKSZK.Szamossaga Then
                    ' Reached when the two Metszet results differ in Szamossaga, or when their
                    ' Unio has a different Szamossaga than the stored one.
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Unlike the return-receipt check, this one compares many stored fields and the full
        ''' service list. The shipment's CimiratNyomtatasSzukseges is dereferenced without a null
        ''' check, so moSzallitmany must be set once an entity has been saved.
        ''' </summary>
        Private Function CimiratNyomtatasSzukseges() As Boolean
            If moEntity Is Nothing Then
                Return True
            ElseIf moEntity.Id = 0 Then
                Return True
            ElseIf moSzallitmany.CimiratNyomtatasSzukseges() = True Then
                Return True
            ElseIf msUgyfelAdat1 <> moEntity.Ugyfeladat1 OrElse msUgyfelAdat2 <> moEntity.Ugyfeladat2 OrElse msMegjegyzes <> moEntity.Megjegyzes OrElse Me.Suly <> moEntity.Suly OrElse
                dENYOsszeg <> moEntity.EnyOsszeg OrElse
                dUVOsszeg <> moEntity.UvOsszeg + If(moEntity.IsFizDijalNoveltUv, If(oSzallitmany IsNot Nothing, oSzallitmany.dSzallitmanyDij(Me) + moEntity.EUtDij, moEntity.FizDij + moEntity.EUtDij), 0) OrElse
                Me.msKezbesitesHelye <> moEntity.KezbHely OrElse
                Me.OrzIdo <> moEntity.OrzIdo OrElse
                Me.getDijTipus <> moEntity.DijTipus OrElse
                (mbSzallitmanyKezelt AndAlso Me.getDijTipus <> "DARAB") <> moEntity.IsSzallitmanyKezelt OrElse
                sFixNapiKezbesitesDatuma <> moEntity.DFixNapiKezb Then
                ' Reached when any listed field differs from its stored value. Fee-increased
                ' cash-on-delivery is rebuilt from the shipment's dSzallitmanyDij when a shipment
                ' is set, otherwise from the stored FizDij; the date of the K_FNK service is
                ' compared as its eight-digit text.
                Return True
            Else
                'lemásoljuk a küldeményre vonatkozó 'szolgáltatásokat'(ezekbe jelenleg a KSZKIdk vannak beleírva)
                'És a listKulonszolgaltatasok lista, amelyekbe szintén KSZKIdk kerülnek bele:
                Dim xKSZK As New CommonLib.clsHalmaz(","c)
                ' Here the whole stored service list is compared with the current one, without the
                ' K_UVT,K_SKZ filter used for the return receipt.
                xKSZK.ErtekStr = moEntity.Szolgaltatasok

                'Ahhoz, hogy a címirat menjen, az kell, hogy a kuldemeny pont azokat a KSZ - ket tartalmazza, amelyekre a cimirat vonatkozik
                Dim xKSZKKeres As New CommonLib.clsHalmaz(","c)
                xKSZKKeres.ErtekStr = String.Join(",", listKulonszolgaltatasok.ToArray)

                If xKSZK.Szamossaga <> xKSZKKeres.Szamossaga Or xKSZK.Unio(xKSZKKeres).Szamossaga <> xKSZK.Szamossaga Then
                    Return True
                ElseIf Not oSzallitmany Is Nothing AndAlso TypeOf oSzallitmany Is clsDALVORIXSzallitmany AndAlso moEntity.IsExtra <> CType(oSzallitmany, clsDALVORIXSzallitmany).bExtraKezeltSzallitmany Then
                    ' Only for a clsDALVORIXSzallitmany shipment: a difference between the stored
                    ' IsExtra and the shipment's bExtraKezeltSzallitmany also forces a reprint.
                    ' UpdateEntity always stores IsExtra as False.
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' The base version accepts nothing and reports no error; derived classes override it to
        ''' attach accompanying parcels through the ByRef strings.
        ''' </summary>
        Overridable Function KiserocsomagFelvetel(oKuld As clsDALVORIXBase, ByRef sTorolt_S_KSZ As String, ByRef sTorolt_0_KSZ As String, ByRef sOrokoltKSZ As String) As String
            Return ""
        End Function

        ''' <summary>
        ''' The base version has no accompanying parcels and returns Nothing.
        ''' </summary>
        Overridable ReadOnly Property colKiseroCsomagok() As colboUzeltiCsomagok
            Get
                Return Nothing
            End Get
        End Property

        ReadOnly Property FizDij_() As Decimal
            Get
                ' Reading this property has a side effect when K_BER is present: FizAlapdij is set
                ' to Alapdij and Porto() is returned. Without K_BER the base FizDij is returned
                ' unchanged.
                If Me("K_BER") IsNot Nothing Then
                    'Laptoppos címirat gomb megjelenítésénél
                    'Időlegesen kiszedve az alapdíjból 0 könyveléssel járó KSZK-k, hogy ne kapjon adó alapra önreg-et a prg.
                    Dim dDij As Decimal = Alapdij
                    Dim dotherDij As Decimal = Porto()
                    MyBase.FizAlapdij = dDij
                    Return dotherDij
                Else
                    Return MyBase.FizDij
                End If
            End Get
        End Property

        ''' <summary>
        ''' An empty fee type makes UpdateEntity store VezerId 0 and lets bSzallitmanyKezelt pass
        ''' through to IsSzallitmanyKezelt.
        ''' </summary>
        Overridable ReadOnly Property getDijTipus() As String
            Get
                Return ""       'Ezt meg kell saját osztályban valósítani (pl. DALVORIX-nél)
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string without K_FNK, otherwise the date as "yyyyMMdd". That same text
        ''' is stored in DFixNapiKezb and compared by the reprint check.
        ''' </summary>
        ReadOnly Property sFixNapiKezbesitesDatuma() As String
            Get

                Dim xKSZ = Me("K_FNK")
                If xKSZ Is Nothing Then Return ""
                Return CType(xKSZ, clsKSzFNK).dtKezbesitesNapja.ToString("yyyyMMdd")

            End Get
        End Property

        ReadOnly Property sEWCKod() As String
            Get

                Dim xKSZ = Me("K_HUL")
                If xKSZ Is Nothing Then Return ""
                Return CType(xKSZ, clsKSzHUL).sEWCKod

            End Get
        End Property

        ''' <summary>
        ''' Like the other K_ENY and K_UVT readers below, this returns 0 or False when the service
        ''' is absent, so callers never need a presence check first.
        ''' </summary>
        ReadOnly Property dENYOsszeg() As Decimal
            Get

                Dim xKSZ = Me("K_ENY")
                If xKSZ Is Nothing Then Return 0
                Return CType(xKSZ, clsKSzENY).Osszeg

            End Get
        End Property

        ReadOnly Property dUVOsszeg() As Decimal
            Get

                Dim xKSZ = Me("K_UVT")
                If xKSZ Is Nothing Then Return 0
                Return CType(xKSZ, clsKSzUVT).Osszeg

            End Get
        End Property

        ReadOnly Property dEredetiUVOsszeg() As Decimal
            Get

                Dim xKSZ = Me("K_UVT")
                If xKSZ Is Nothing Then Return 0
                Return CType(xKSZ, clsKSzUVT).dEredetiUVOsszeg

            End Get
        End Property

        ReadOnly Property bFizdijjalNoveltUV() As Boolean
            Get

                Dim xKSZ = Me("K_UVT")
                If xKSZ Is Nothing Then Return False
                Return CType(xKSZ, clsKSzUVT).bFizdijjalNoveltUV

            End Get
        End Property


        ''' <summary>
        ''' Overridable, unlike the other cash-on-delivery readers. dSzallitasiDij calls it, so an
        ''' override changes the shipping fee as well.
        ''' </summary>
        Overridable ReadOnly Property dEUtDij() As Decimal
            Get
                Dim xKSZ = Me("K_UVT")
                If xKSZ Is Nothing Then Return 0
                Return CType(xKSZ, clsKSzUVT).dEUtDij
            End Get
        End Property


    End Class

End Namespace
