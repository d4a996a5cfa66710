' Keeps an in-memory model of one FeladojegyzekEntity: a list of clsDALVORIXSzallitmany wrappers,
' each holding clsDALVORIXBase items built from KuldemenyEntity records. The constructor calls
' Load, which rebuilds every wrapper from the stored entities. Import, copy and delete methods
' then change the wrappers and their items. Save writes the wrappers back into the entity graph
' and the repository while an ISorszamLock is held. Deletions also take a per-address lock through
' LockManager. GetSzallitmany decides which wrapper an item joins: a fresh one, or the last
' non-inverse wrapper with an equal address.
Imports Cimiratkitolto.Model
Imports Cimiratkitolto.DataRepository

Namespace DralaTo
    Public Class clsDALVORIXJegyzek

        ''' <summary>
        ''' Wrapper order is significant. Load appends in ascending entity Id order and
        ''' GetSzallitmany appends new wrappers at the end. FindLast therefore picks the most
        ''' recently added match, while getNemInverzKuldemeny and GetSzallitmany(entity) return the
        ''' first match.
        ''' </summary>
        Private mcolSzallitmanyok As List(Of clsDALVORIXSzallitmany)
        Private mJegyzekId As Integer
        ''' <summary>
        ''' Built in Load from the jegyzek entity and the current user. Every item is given it
        ''' through SetMegallapodasFuggoAdatok before its data is set.
        ''' </summary>
        Private moMegallapodas As ClsStr1.sclsMegallapodas
        Private moFeladoJegyzekEntity As FeladojegyzekEntity
        Private moJegyzekRepository As IFeladojegyzekRepository
        ''' <summary>
        ''' Load resets this to 0 and NextSzallitmanySorszam pre-increments it, so the first number
        ''' handed out after a load is 1.
        ''' </summary>
        Private mLastSzallitmanySorszam As Integer = 0
        Private moUtoljaraVarazsoltEntitas As KuldemenyEntity

        Public ReadOnly Property oFeladoJegyzekEntity As FeladojegyzekEntity
            Get
                Return moFeladoJegyzekEntity
            End Get
        End Property

        ''' <summary>
        ''' The counter lives only in memory and restarts after each Load: the first call returns 1,
        ''' the second 2, and so on.
        ''' </summary>
        Public Function NextSzallitmanySorszam() As Integer
            mLastSzallitmanySorszam += 1
            Return mLastSzallitmanySorszam
        End Function

        ''' <summary>
        ''' Asks each wrapper in list order and returns the first non-Nothing answer. It returns
        ''' Nothing when the list is empty or no wrapper matches the address.
        ''' </summary>
        Friend Function getNemInverzKuldemeny(ByVal oCimadat As clsSzallitmanyCimadat) As clsDALVORIXBase
            Dim oKuld As clsDALVORIXBase = Nothing
            For Each oSzall As clsDALVORIXSzallitmany In mcolSzallitmanyok
                oKuld = oSzall.getNemInverzKuldemeny(oCimadat)
                If oKuld IsNot Nothing Then Return oKuld
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same search, keyed by Ragszam. UpdateInverzKapcsolodoKuldemenyek uses it to find the
        ''' non-inverse partner of an inverse item.
        ''' </summary>
        Friend Function getNemInverzKuldemeny(ByVal iRagszam As Long) As clsDALVORIXBase
            Dim oKuld As clsDALVORIXBase = Nothing
            For Each oSzall As clsDALVORIXSzallitmany In mcolSzallitmanyok
                oKuld = oSzall.getNemInverzKuldemeny(iRagszam)
                If oKuld IsNot Nothing Then Return oKuld
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Delegates to every wrapper, so any item that still refers to the given one as its
        ''' partner is cleared before deletion goes on.
        ''' </summary>
        Friend Sub ClearKapcsolodoInverz(ByVal xoMarNemApa As clsDALVORIXBase)
            For Each oSzall As clsDALVORIXSzallitmany In mcolSzallitmanyok
                oSzall.ClearKapcsolodoInverz(xoMarNemApa)
            Next
        End Sub

        ''' <summary>
        ''' While True, RemoveKuldemeny receives False as its second argument (Not mbBulkTorles),
        ''' and KuldemenyTorles skips its own Save. BulkTorlesVeg and KuldemenyekTorlese set it back
        ''' to False.
        ''' </summary>
        Private mbBulkTorles As Boolean = False

        Public Property oUtoljaraVarazsoltEntitas As KuldemenyEntity
            Get
                Return moUtoljaraVarazsoltEntitas
            End Get
            Set(ByVal value As KuldemenyEntity)
                moUtoljaraVarazsoltEntitas = value
            End Set
        End Property
        ''' <summary>
        ''' The entity must belong to one of the loaded wrappers. The new address is set first on
        ''' the matching item, then on its wrapper.
        ''' </summary>
        Public Sub UpdateCimadat(ByRef xoKuldToModify As KuldemenyEntity, ByVal xoUjCimadat As clsSzallitmanyCimadat)
            Dim xoSzall As clsDALVORIXSzallitmany = GetSzallitmany(xoKuldToModify)
            xoSzall.getKuldemeny(xoKuldToModify).SetCimadat(xoUjCimadat)
            xoSzall.UpdateCimadat(xoUjCimadat)
        End Sub
        ''' <summary>
        ''' Makes the Kulonszolgaltatasok list consistent with the amounts, the jegyzek flags and
        ''' the time window, and picks a variant code. It then places the item into a wrapper and
        ''' validates it through SetKuldemenyAdatok. Outside test mode, a valid item is added and
        ''' saved. Return codes: 0 means saved unchanged, 2 means saved after automatic edits, and 1
        ''' means an error whose text is in sHibaUzenet. The passed entity is modified in every
        ''' mode.
        ''' </summary>
        Public Function KuldemenyImport(ByRef xoKuldImp As KuldemenyEntity, ByRef sHibaUzenet As String, Optional ByVal CsakTeszt As Boolean = False) As Long
            ' Despite the prefix this is a Long that holds only 0 or 2; the value 2 is returned
            ' as-is when the save succeeds.
            Dim bAutomatikusValtozasVoltImportalaskor As Long = 0
            ' Összeg ellenőrzés 
            If xoKuldImp.EnyOsszeg > 0D AndAlso Not xoKuldImp.Kulonszolgaltatasok.Contains("K_ENY") Then
                xoKuldImp.Kulonszolgaltatasok.Add("K_ENY")
                bAutomatikusValtozasVoltImportalaskor = 2
            End If
            If xoKuldImp.EnyOsszeg = 0D AndAlso xoKuldImp.Kulonszolgaltatasok.Contains("K_ENY") Then
                xoKuldImp.Kulonszolgaltatasok.Remove("K_ENY")
                bAutomatikusValtozasVoltImportalaskor = 2
            End If
            ' Same rule for UvOsszeg and K_UVT: a positive amount adds the code and zero removes
            ' it.
            If xoKuldImp.UvOsszeg > 0D AndAlso Not xoKuldImp.Kulonszolgaltatasok.Contains("K_UVT") Then
                xoKuldImp.Kulonszolgaltatasok.Add("K_UVT")
                bAutomatikusValtozasVoltImportalaskor = 2
            End If
            If xoKuldImp.UvOsszeg = 0D AndAlso xoKuldImp.Kulonszolgaltatasok.Contains("K_UVT") Then
                xoKuldImp.Kulonszolgaltatasok.Remove("K_UVT")
                bAutomatikusValtozasVoltImportalaskor = 2
            End If

            ' On a lehivasos jegyzek, K_INV and K_BER are stripped. Such an item therefore always
            ' takes the non-inverse branch below.
            If moFeladoJegyzekEntity.IsLehivasos AndAlso xoKuldImp.Kulonszolgaltatasok.Contains("K_INV") Then
                xoKuldImp.Kulonszolgaltatasok.Remove("K_INV")
                bAutomatikusValtozasVoltImportalaskor = 2
            End If
            If moFeladoJegyzekEntity.IsLehivasos AndAlso xoKuldImp.Kulonszolgaltatasok.Contains("K_BER") Then
                xoKuldImp.Kulonszolgaltatasok.Remove("K_BER")
                bAutomatikusValtozasVoltImportalaskor = 2
            End If

            ' Variant choice: K_INV gives V_UZL_3, with Suly forced to 0 and IsInverz set.
            ' Otherwise a non-zero UvOsszeg gives V_UZL_2, and zero gives V_UZL_1. Example:
            ' UvOsszeg 0 and no K_INV yields V_UZL_1.
            Dim sVez As String = ""
            If xoKuldImp.Kulonszolgaltatasok.Contains("K_INV") Then
                sVez = "V_UZL_3"
                If xoKuldImp.Suly > 0D Then
                    xoKuldImp.Suly = 0D
                    bAutomatikusValtozasVoltImportalaskor = 2
                End If
                xoKuldImp.IsInverz = True
            Else
                xoKuldImp.IsInverz = False
                If xoKuldImp.UvOsszeg <> 0D Then
                    sVez = "V_UZL_2"
                    ' Positive amounts already gained K_UVT above, so this branch is reached only
                    ' for a negative UvOsszeg; it sets the flag without adding the code.
                    If Not xoKuldImp.Kulonszolgaltatasok.Contains("K_UVT") Then
                        bAutomatikusValtozasVoltImportalaskor = 2
                    End If
                Else
                    If xoKuldImp.Kulonszolgaltatasok.Contains("K_UVT") Then
                        xoKuldImp.Kulonszolgaltatasok.Remove("K_UVT")
                        bAutomatikusValtozasVoltImportalaskor = 2
                    End If
                    sVez = "V_UZL_1"
                End If
            End If

            ' K_LEH follows IsLehivasos. Because K_INV was removed for lehivasos jegyzeks, every
            ' item there gets K_LEH; on other jegyzeks it is removed.
            If moFeladoJegyzekEntity.IsLehivasos Then
                If sVez = "V_UZL_1" Or sVez = "V_UZL_2" Then
                    If Not xoKuldImp.Kulonszolgaltatasok.Contains("K_LEH") Then
                        xoKuldImp.Kulonszolgaltatasok.Add("K_LEH")
                        bAutomatikusValtozasVoltImportalaskor = 2
                    End If
                End If
            Else
                If xoKuldImp.Kulonszolgaltatasok.Contains("K_LEH") Then
                    xoKuldImp.Kulonszolgaltatasok.Remove("K_LEH")
                    bAutomatikusValtozasVoltImportalaskor = 2
                End If
            End If

            ' Postaszolgálati ügyfél mezőinek kitöltése 
            If moFeladoJegyzekEntity.Megallapodas.IsPostaszolgalati Then
                ' K_PSZ mirrors Megallapodas.IsPostaszolgalati of the jegyzek, whatever the import
                ' entity contained.
                If Not xoKuldImp.Kulonszolgaltatasok.Contains("K_PSZ") Then
                    xoKuldImp.Kulonszolgaltatasok.Add("K_PSZ")
                    bAutomatikusValtozasVoltImportalaskor = 2
                End If
            Else
                If xoKuldImp.Kulonszolgaltatasok.Contains("K_PSZ") Then
                    xoKuldImp.Kulonszolgaltatasok.Remove("K_PSZ")
                    bAutomatikusValtozasVoltImportalaskor = 2
                End If
            End If

            ' K_IDA is present exactly when IdoAblak is not an empty string.
            If xoKuldImp.IdoAblak <> "" Then
                If Not xoKuldImp.Kulonszolgaltatasok.Contains("K_IDA") Then
                    xoKuldImp.Kulonszolgaltatasok.Add("K_IDA")
                    bAutomatikusValtozasVoltImportalaskor = 2
                End If
            Else
                If xoKuldImp.Kulonszolgaltatasok.Contains("K_IDA") Then
                    xoKuldImp.Kulonszolgaltatasok.Remove("K_IDA")
                    bAutomatikusValtozasVoltImportalaskor = 2
                End If
            End If

            ' Inverz -nél csak külön csomagot adunk fel, különben össze
            Dim xoSzall As clsDALVORIXSzallitmany
            Dim xoCimadat As New clsSzallitmanyCimadat(xoKuldImp)
            ' Inverse items, items whose KezbesitesHelye is CS, and all items under a
            ' postaszolgalati agreement always get a fresh wrapper. Other items reuse the last
            ' matching non-inverse wrapper, or a new one once that wrapper holds 999 items. Either
            ' call also drops other wrappers that have no items.
            If xoKuldImp.Kulonszolgaltatasok.Contains("K_INV") Or xoCimadat.sKezbesitesHelye = "CS" Or oFeladoJegyzekEntity.Megallapodas.IsPostaszolgalati Then
                xoSzall = Me.GetSzallitmany(xoCimadat, True, True)
            Else
                xoSzall = Me.GetSzallitmany(xoCimadat, False, True)
            End If
            Dim sNetto As String = ""
            ' The new item points at the chosen wrapper but is not added to it here; it joins only
            ' after validation passes and outside test mode.
            Dim oVK As New clsDALVORIXVarazsoltKuldemeny(sVez, UVFizmod) : oVK.oKuldemeny.oSzallitmany = xoSzall
            oVK.oKuldemeny.SetMegallapodasFuggoAdatok(moMegallapodas)
            oVK.oKuldemeny.SetCimadat(xoCimadat)
            ' K_DU is always removed on import.
            If xoKuldImp.Kulonszolgaltatasok.Contains("K_DU") Then xoKuldImp.Kulonszolgaltatasok.Remove("K_DU") : bAutomatikusValtozasVoltImportalaskor = 2

            ' K_MSZ is kept only if the item, now carrying its agreement and address, accepts the
            ' K_MSZ service looked up for its base service.
            If xoKuldImp.Kulonszolgaltatasok.Contains("K_MSZ") Then
                If Not oVK.oKuldemeny.ValaszthatoKulonszolgEllenorzes(clsPBFGlobal.GetKulonSzolg(oVK.oKuldemeny.AlapSzolg.sSzolgId, "K_MSZ", "")) Then
                    xoKuldImp.Kulonszolgaltatasok.Remove("K_MSZ")
                    bAutomatikusValtozasVoltImportalaskor = 2
                End If
            End If

            ' Mindenképp legyen benne! 
            If Not xoKuldImp.Kulonszolgaltatasok.Contains("K_ORZ") Then xoKuldImp.Kulonszolgaltatasok.Add("K_ORZ") : bAutomatikusValtozasVoltImportalaskor = 2

            ' Whenever K_PSZ is present the flag is set to 2 unconditionally, so a postaszolgalati
            ' import never returns 0 after a successful save.
            If xoKuldImp.Kulonszolgaltatasok.Contains("K_PSZ") Then
                xoKuldImp.IsSzallitmanyKezelt = False
                ' kiszedek mindent ami ütközik 
                If xoKuldImp.Kulonszolgaltatasok.Contains("K_BER") Then xoKuldImp.Kulonszolgaltatasok.Remove("K_BER")
                bAutomatikusValtozasVoltImportalaskor = 2
            End If

            ' lS goes in as 1. If SetKuldemenyAdatok leaves it at 2, the import counts as
            ' automatically changed. A non-empty sNetto is error text.
            Dim lS As Long = 1
            sNetto = oVK.SetKuldemenyAdatok(xoKuldImp, moFeladoJegyzekEntity, Nothing, lS, False)
            If lS = 2 Then bAutomatikusValtozasVoltImportalaskor = 2

            ' Szolgaltatasok is rebuilt after all edits as a comma-joined string; for example,
            ' K_ENY and K_ORZ give "K_ENY,K_ORZ".
            xoKuldImp.Szolgaltatasok = String.Join(",", xoKuldImp.Kulonszolgaltatasok.ToArray())

            ' In test mode the result is 0 for an empty message and 1 otherwise; 2 is never
            ' returned, and nothing is added or saved.
            If CsakTeszt = True Then
                sHibaUzenet = sNetto
                Return IIf(String.IsNullOrEmpty(sHibaUzenet), 0, 1)
            ElseIf oVK.eState = clsDALVORIXVarazsoltKuldemeny.meDALVORIXVarazsoltKuldemenyStatusz.eHelyes Then
                ' The parcel joins its shipment before saving. If Save fails, the parcel is taken
                ' out again and 1 is returned.
                xoSzall.AddKuldemeny(oVK.oKuldemeny, True)
                'Sorszám lekérdezés
                Dim oLock As New clsSorszamLockDummy
                ' Save returns empty text on success. On failure the item is removed again from
                ' the wrapper it just joined.
                sNetto = Me.Save(oLock)
                If sNetto <> "" Then
                    xoSzall.RemoveKuldemeny(oVK.oKuldemeny)
                    sHibaUzenet = sNetto
                    Return 1L
                Else
                    ' The ByRef argument is replaced with the item's entity, so the caller holds
                    ' the instance that is now in the jegyzek.
                    xoKuldImp = oVK.oKuldemeny.Entity
                    sHibaUzenet = ""

                    If bAutomatikusValtozasVoltImportalaskor = 2 Then
                        Return 2L
                    Else
                        Return 0L
                    End If
                End If
            Else
                ' Validation failed. The item was never added, but the wrapper chosen above stays
                ' in the list; if it is empty, a later GetSzallitmany or Save removes it.
                sHibaUzenet = sNetto
                Return 1L
            End If
        End Function

        ''' <summary>
        ''' The lock is keyed by the address text and JegyzekId. The result is Nothing if the
        ''' address is locked elsewhere, so callers must check it and release it themselves.
        ''' </summary>
        Private Function LockCimadat(ByVal xoCimadat As clsSzallitmanyCimadat) As ILock
            ' létrehoz egy lock kéretet
            Dim oLock As ILock = LockManager.createSzallitmanyLock(xoCimadat.ToString, JegyzekId)
            ' Lock kérete aquire függvényel lehet kérni
            ' Ha a függvény visszatérése igaz, akkor lock-oltan van. 
            ' Ha hamis, akkor máshol locolt a cimadat adat, vagy adatok.

            If Not oLock.aquire() Then
                Return Nothing
            Else
                Return oLock
            End If
        End Function
        ''' <summary>
        ''' Releases every wrapper lock of this jegyzek in one call rather than one address at a
        ''' time.
        ''' </summary>
        Private Sub ReleaseCimadatLock()
            ' a jegyzék összes szállítmány lock-ját elengedi
            LockManager.releaseOsszesSzallitmanyLock(JegyzekId)
        End Sub
        ''' <summary>
        ''' Only releases the address locks; the in-memory wrappers and items are left as they are.
        ''' </summary>
        Public Sub ImportalasMegsem()
            ReleaseCimadatLock()
        End Sub
        ''' <summary>
        ''' Before saving, each inverse item without a partner is linked to the first non-inverse
        ''' item at its wrapper's address. The result is Save's error text, or empty on success.
        ''' </summary>
        Public Function ImportalasLezaras() As String
            For Each oSzall As clsDALVORIXSzallitmany In mcolSzallitmanyok
                For Each oKuld As clsDALVORIXBase In oSzall.oKuldemenyek
                    If oKuld.isInverz AndAlso oKuld.oInverzKapcsolodoKuldemenye Is Nothing Then
                        oKuld.oInverzKapcsolodoKuldemenye = getNemInverzKuldemeny(oKuld.oSzallitmany.oCimadat)
                    End If
                Next
            Next
            Return Me.Save(New clsSorszamLock())
        End Function

        ''' <summary>
        ''' Runs Save with a fresh clsSorszamLock and ignores its returned text; the in-memory model
        ''' is not reloaded.
        ''' </summary>
        Public Sub Reset()
            Call Save(New clsSorszamLock())
        End Sub


#Region "IfNotEqual just a little more efficient than Update database cols."
        ''' <summary>
        ''' Assigns only when the values differ. The string overload compares through StrComp, so
        ''' the outcome follows the module's Option Compare setting.
        ''' </summary>
        Public Class IfNotEqual
            Public Shared Sub Update(ByRef mit As String, ByVal mivel As String)
                If StrComp(mit, mivel) <> 0 Then mit = mivel
            End Sub
            Public Shared Sub Update(ByRef mit As Integer, ByVal mivel As Integer)
                If mit <> mivel Then mit = mivel
            End Sub
            Public Shared Sub Update(ByRef mit As Boolean, ByVal mivel As Boolean)
                If mit <> mivel Then mit = mivel
            End Sub
        End Class
#End Region

        Public ReadOnly Property JegyzekRepo As IFeladojegyzekRepository

            Get
                Return moJegyzekRepository
            End Get
        End Property

        Public ReadOnly Property JegyzekId As Integer
            Get
                Return mJegyzekId
            End Get
        End Property

        Public ReadOnly Property oMegallapodas As ClsStr1.sclsMegallapodas
            Get
                Return moMegallapodas
            End Get
        End Property

        ''' <summary>
        ''' Read from the entity on every access and passed to every clsDALVORIXVarazsoltKuldemeny
        ''' this class creates.
        ''' </summary>
        Public ReadOnly Property UVFizmod As String
            Get
                Return moFeladoJegyzekEntity.UvKezMod
            End Get
        End Property

        ''' <summary>
        ''' Load reads Megallapodas fields, so a jegyzek without an agreement is rejected before
        ''' anything is stored.
        ''' </summary>
        Public Sub New(ByVal xoFeladojegyzek As FeladojegyzekEntity,
                       ByVal xoRepo As IFeladojegyzekRepository)
            If xoFeladojegyzek.Megallapodas Is Nothing Then
                Throw New Exception(clsResManager.GetString(59))
            End If
            moFeladoJegyzekEntity = xoFeladojegyzek
            moJegyzekRepository = xoRepo
            Load()
        End Sub

        ''' <summary>
        ''' Counts non-inverse wrappers at the same address whose dSzallitmanyDarab is 1 and whose
        ''' first item has base service A_176_NET. Because AndAlso short-circuits, getFirstKuldemeny
        ''' is reached only for wrappers with a count of 1.
        ''' </summary>
        Public Function GetSzallitmanyDarab1NETNemInverz(ByVal xoCimadat As clsSzallitmanyCimadat) As Long
            Return mcolSzallitmanyok.FindAll(Function(x) x.oCimadat.Equals(xoCimadat) AndAlso
                                                         x.isInverz = False AndAlso
                                                         x.dSzallitmanyDarab(Nothing) = 1L AndAlso
                                                         x.getFirstKuldemeny.AlapSzolg.sSzolgId = "A_176_NET").Count
        End Function
        ''' <summary>
        ''' bUjSzallitmany True always appends a new wrapper. Otherwise the last non-inverse wrapper
        ''' with an equal address is reused; if none exists a new one is created, and with
        ''' bGenerateAfter999 a wrapper holding exactly 999 items is replaced by a new one. Example:
        ''' 998 items means reuse, 999 means new. Afterwards every other wrapper whose
        ''' dSzallitmanyDarab is 0 is removed; the returned wrapper is kept even if empty.
        ''' </summary>
        Public Function GetSzallitmany(ByVal xoCimadat As clsSzallitmanyCimadat, ByVal bUjSzallitmany As Boolean, ByVal bGenerateAfter999 As Boolean) As clsDALVORIXSzallitmany
            'Cím szerint keres szállítmányt
            Dim oSzall As clsDALVORIXSzallitmany
            If bUjSzallitmany Then
                oSzall = New clsDALVORIXSzallitmany(Me, xoCimadat)
                mcolSzallitmanyok.Add(oSzall)
            Else
                oSzall = mcolSzallitmanyok.FindLast(Function(x) x.oCimadat.Equals(xoCimadat) And x.isInverz = False)
                If oSzall Is Nothing Then
                    oSzall = New clsDALVORIXSzallitmany(Me, xoCimadat)
                    mcolSzallitmanyok.Add(oSzall)
                ElseIf bGenerateAfter999 AndAlso oSzall.oKuldemenyek.Count = 999 Then
                    oSzall = New clsDALVORIXSzallitmany(Me, xoCimadat)
                    mcolSzallitmanyok.Add(oSzall)
                End If
            End If

            'Törli a 0 elemű szállítmányokat
            mcolSzallitmanyok.RemoveAll(Function(x) Not x.Equals(oSzall) AndAlso x.dSzallitmanyDarab(Nothing) = 0)
            Return oSzall
        End Function

        ''' <summary>
        ''' Returns the first wrapper whose getKuldemeny finds the entity, or Nothing.
        ''' KuldemenyMasolas and KuldemenyTorles check for Nothing.
        ''' </summary>
        Public Function GetSzallitmany(ByVal xoKuldE As KuldemenyEntity) As clsDALVORIXSzallitmany
            For Each xoSzall As clsDALVORIXSzallitmany In Me.mcolSzallitmanyok
                If xoSzall.getKuldemeny(xoKuldE) IsNot Nothing Then
                    Return xoSzall
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Each factory hands this object to a clsDALVORIXVarazslo through a different constructor
        ''' overload; the wizard itself holds the logic.
        ''' </summary>
        Public Function UjInverzKuldemeny(ByVal refSorszam As Long, ByVal bNetCsomag As Boolean) As clsDALVORIXVarazslo
            Return New clsDALVORIXVarazslo(Me, refSorszam, bNetCsomag)
        End Function

        Public Function UjCsereInverzKuldemeny(ByVal refSorszam As Long) As clsDALVORIXVarazslo
            Return New clsDALVORIXVarazslo(Me, refSorszam)
        End Function

        Public Function UjKuldemeny(ByVal bNetCsomag As Boolean) As clsDALVORIXVarazslo
            Return New clsDALVORIXVarazslo(Me, bNetCsomag)
        End Function

        Public Function KuldemenyModositas(ByVal xoKuldE As KuldemenyEntity, ByVal bNetCsomag As Boolean) As clsDALVORIXVarazslo
            Return New clsDALVORIXVarazslo(Me, xoKuldE, bNetCsomag)
        End Function

        ''' <summary>
        ''' Rebuilds the whole model from the entity and always returns an empty string. The
        ''' agreement gets fixed values plus the jegyzek agreement and the current user. Stored
        ''' wrappers with no items get no wrapper here, and Save later treats such entities as
        ''' deleted and clears their item lists.
        ''' </summary>
        Public Function Load() As String
            Dim xoSzallEntityCollection As New List(Of SzallitmanyEntity)
            mLastSzallitmanySorszam = 0

            mJegyzekId = moFeladoJegyzekEntity.Id
            'Megállapodás összerakása:
            moMegallapodas = New ClsStr1.sclsMegallapodas
            moMegallapodas.bETV = True
            moMegallapodas.sEUV = "2"
            moMegallapodas.sExtra = If(moFeladoJegyzekEntity.Megallapodas.IsExtra, "1", "0")
            moMegallapodas.sFizMod = "1"
            moMegallapodas.sMegallId = moFeladoJegyzekEntity.Megallapodas.Azonosito
            moMegallapodas.sPh = "1"
            moMegallapodas.sUgyfelId = FelhasznaloEntity.AktualisFelhasznalo.Azonosito

            moMegallapodas.sDME = FelhasznaloEntity.AktualisFelhasznalo.UgyfelKod

            mcolSzallitmanyok = New List(Of clsDALVORIXSzallitmany)
            If moFeladoJegyzekEntity.Szallitmanyok IsNot Nothing Then
                xoSzallEntityCollection.AddRange(moFeladoJegyzekEntity.Szallitmanyok)
                ' Sorts ascending by Id so wrapper order is stable between loads; for example, Ids
                ' 7, 3 and 5 load as 3, 5 and 7.
                xoSzallEntityCollection.Sort(Function(x1, x2) If(x1.Id = x2.Id, 0, If(x1.Id < x2.Id, -1, 1)))
                Dim oSzall As clsDALVORIXSzallitmany
                For Each xoSzallE As SzallitmanyEntity In xoSzallEntityCollection
                    If xoSzallE.Kuldemenyek.Count > 0 Then
                        Dim oAktSc As New clsSzallitmanyCimadat
                        With oAktSc
                            .sIrsz = xoSzallE.Iranyitoszam
                            .sTelepules = xoSzallE.Telepules
                            .sKozteruletNev = xoSzallE.KozteruletNev
                            .sKozteruletJelleg = xoSzallE.Jelleg
                            .sHazszam = xoSzallE.Hazszam
                            .sKezbesitesHelye = xoSzallE.KezbHely
                            .sTelvoTiaNev = xoSzallE.CimadatMegnevezes
                            .sNev = xoSzallE.Nev
                        End With
                        ' True always creates a new wrapper, so two stored shipments with the same
                        ' address stay separate after loading.
                        oSzall = GetSzallitmany(oAktSc, True, True)
                        oSzall.Entity = xoSzallE
                        If xoSzallE.Kuldemenyek IsNot Nothing Then
                            For Each xoKuld As KuldemenyEntity In xoSzallE.Kuldemenyek
                                ' Each stored item is rebuilt with its saved SzolgValtozat, and
                                ' the result of SetKuldemenyAdatok is ignored. The stored entity
                                ' is then reattached so the item refers to that instance, not a
                                ' copy.
                                Dim oVK As New clsDALVORIXVarazsoltKuldemeny(xoKuld.SzolgValtozat, UVFizmod) : oVK.oKuldemeny.oSzallitmany = oSzall
                                oVK.oKuldemeny.SetMegallapodasFuggoAdatok(moMegallapodas)
                                oVK.oKuldemeny.SetCimadat(oAktSc)
                                oVK.SetKuldemenyAdatok(xoKuld, moFeladoJegyzekEntity, Nothing, 0, False)
                                oVK.oKuldemeny.Entity = xoKuld
                                oSzall.AddKuldemeny(oVK.oKuldemeny, False)
                            Next
                        End If
                    End If
                Next
                ' Rearranging and partner linking run only after every wrapper is filled, because
                ' an inverse item's partner may sit in another wrapper.
                For Each oSz As clsDALVORIXSzallitmany In mcolSzallitmanyok
                    oSz.KulonszolgRendezes()
                Next
                UpdateInverzKapcsolodoKuldemenyek()

            End If

            Return ""
        End Function

        ''' <summary>
        ''' Each inverse item is linked to the first non-inverse item with the same Ragszam. The
        ''' link is overwritten, becoming Nothing when no partner is found.
        ''' </summary>
        Friend Sub UpdateInverzKapcsolodoKuldemenyek()
            For Each oSzall As clsDALVORIXSzallitmany In mcolSzallitmanyok
                For Each oKuld As clsDALVORIXBase In oSzall.oKuldemenyek
                    If oKuld.isInverz Then
                        Dim oKuldCsereApa As clsDALVORIXBase = Me.getNemInverzKuldemeny(oKuld.Entity.Ragszam)
                        oKuld.oInverzKapcsolodoKuldemenye = oKuldCsereApa
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Throws if the wrapper is not in the list. Its entity is detached from the jegyzek, and
        ''' each item entity that still names it gets SzallitmanyId -1 and no shipment. Only
        ''' entities with a non-zero Id are recorded in the given set, and finally the wrapper is
        ''' removed.
        ''' </summary>
        Private Sub DeleteSzallitmany(ByVal oSzallitmany As clsDALVORIXSzallitmany, Optional ByVal colTorlendoSzallitmanyEntity As HashSet(Of SzallitmanyEntity) = Nothing)
            If Not mcolSzallitmanyok.Contains(oSzallitmany) Then Throw New Exception(clsResManager.GetString(119))
            If oSzallitmany.Entity IsNot Nothing Then
                oSzallitmany.Entity.Feladojegyzek = Nothing
                oSzallitmany.Entity.FeladojegyzekId = 0
                If oSzallitmany.Entity.Kuldemenyek IsNot Nothing Then

                    For Each xoKuldE As KuldemenyEntity In oSzallitmany.Entity.Kuldemenyek
                        If xoKuldE.SzallitmanyId = oSzallitmany.Entity.Id Then
                            xoKuldE.SzallitmanyId = -1
                            xoKuldE.Szallitmany = Nothing
                        End If
                    Next xoKuldE
                    oSzallitmany.oKuldemenyek.Clear()
                    oSzallitmany.Entity.Kuldemenyek.Clear()
                End If
                Me.moFeladoJegyzekEntity.Szallitmanyok.Remove(oSzallitmany.Entity)
                If oSzallitmany.Entity.Id <> 0 AndAlso colTorlendoSzallitmanyEntity IsNot Nothing Then
                    colTorlendoSzallitmanyEntity.Add(oSzallitmany.Entity)
                End If
            End If
            mcolSzallitmanyok.Remove(oSzallitmany)
        End Sub

#Disable Warning IDE1006 ' Naming Styles
        ''' <summary>
        ''' Steps run in a fixed order: take the lock; update every wrapper in two passes; collect
        ''' item entities to delete and hand them to the repository; delete empty wrappers; clear
        ''' entity shipments that have no wrapper; then append new item entities to the jegyzek
        ''' list.
        ''' </summary>
        Public Function Save(ByRef xoLock As ISorszamLock) As String
#Enable Warning IDE1006 ' Naming Styles
            ' Empty text means the lock was taken. This early return happens before Try, so
            ' ReleaseLock is not called when locking fails.
            Dim lockError As String = xoLock.Lock
            If lockError <> "" Then Return lockError

            Try
                Dim colTorlendoSzallitmany As New HashSet(Of SzallitmanyEntity)

                Dim colMentendoSzallitmany As New List(Of clsDALVORIXSzallitmany) 'Üres szállítmányok, amiket törölni kell
                Dim colMentendoKuldemeny As New List(Of KuldemenyEntity) ' a kuldemenyeket is törölni kell 
                'összes küldemények gyűjtése
                Dim colMindanKuldemenyek As New List(Of KuldemenyEntity)
                For Each xoSzallE As SzallitmanyEntity In moFeladoJegyzekEntity.Szallitmanyok
                    For Each xoKuldE As KuldemenyEntity In xoSzallE.Kuldemenyek
                        colMindanKuldemenyek.Add(xoKuldE)
                    Next
                Next

                ' üres szállítmányok gyűjtése
                For Each xoSzallE As clsDALVORIXSzallitmany In Me.mcolSzallitmanyok
                    If xoSzallE.oKuldemenyek.Count = 0 Then
                        colMentendoSzallitmany.Add(xoSzallE)
                    End If
                Next

                ' Both passes stop at the first error and return it; wrappers already updated stay
                ' changed, and Finally still releases the lock.
                For Each oSzallitmany As clsDALVORIXSzallitmany In mcolSzallitmanyok
                    Dim sError As String = oSzallitmany.UpdateSzallitmany(moFeladoJegyzekEntity, xoLock, False)
                    If sError <> "" Then Return sError
                Next
                For Each oSzallitmany As clsDALVORIXSzallitmany In mcolSzallitmanyok
                    Dim sError As String = oSzallitmany.UpdateSzallitmany(moFeladoJegyzekEntity, xoLock, True)
                    If sError <> "" Then Return sError
                Next

                'itt nézi meg, hogy kell e törölni
                For Each xoKuldE As KuldemenyEntity In colMindanKuldemenyek
                    ' An item is kept only if it still has a shipment and its SzallitmanyId is not
                    ' -1, the mark DeleteSzallitmany sets. A null SzallitmanyId reads as 0 and is
                    ' kept.
                    If xoKuldE.Szallitmany IsNot Nothing AndAlso xoKuldE.SzallitmanyId.GetValueOrDefault() <> -1 Then Continue For
                    colMentendoKuldemeny.Add(xoKuldE)
                Next


                ' Also collects items in the jegyzek list that no shipment contains any more;
                ' Contains keeps the delete list free of duplicates.
                For Each xoKuldE As KuldemenyEntity In moFeladoJegyzekEntity.Kuldemenyek
                    '' ha benne van valamelyik szállítmányban, akkor megvan a küldeményünk. Ha nincs benne, akkor ki kell venni. 
                    Dim bKuldeményMegtalalt As Boolean = False
                    For Each xoSzallE As SzallitmanyEntity In moFeladoJegyzekEntity.Szallitmanyok
                        For Each XkuldEXoSzall As KuldemenyEntity In xoSzallE.Kuldemenyek
                            If XkuldEXoSzall.Equals(xoKuldE) Then
                                bKuldeményMegtalalt = True
                                Exit For
                            End If
                        Next
                        If bKuldeményMegtalalt Then
                            Exit For
                        End If
                    Next

                    If Not bKuldeményMegtalalt Then
                        If Not colMentendoKuldemeny.Contains(xoKuldE) Then
                            colMentendoKuldemeny.Add(xoKuldE)
                        End If

                    End If

                Next

                'Küldemények törlése a jegyzékből
                moJegyzekRepository.DeleteKuldmenyekFromJegyzek(moFeladoJegyzekEntity, colMentendoKuldemeny)

                'Üres szállítmányok törlése
                For Each oSzallitmany As clsDALVORIXSzallitmany In colMentendoSzallitmany
                    DeleteSzallitmany(oSzallitmany, colTorlendoSzallitmany)
                Next

                'Törölt szállítmányok tételek kitöltése null
                For Each xoSzallE As SzallitmanyEntity In moFeladoJegyzekEntity.Szallitmanyok
                    ' Entity shipments without a wrapper, such as those Load skipped for having no
                    ' items, are recorded and emptied.
                    If Not mcolSzallitmanyok.Exists(Function(s) s.Entity IsNot Nothing AndAlso s.Entity.Equals(xoSzallE)) Then
                        colTorlendoSzallitmany.Add(xoSzallE)
                        If xoSzallE.Kuldemenyek IsNot Nothing Then xoSzallE.Kuldemenyek.Clear()
                    End If
                Next
                ' New item entities are numbered after the current maximum. Example: existing
                ' Sorszam 1, 2 and 5 give the next item 6, then 7, since Max is recomputed after
                ' each Add; an empty list starts at 1.
                For Each xooSz As clsDALVORIXSzallitmany In mcolSzallitmanyok
                    For Each xooKuld As clsDALVORIXBase In xooSz.oKuldemenyek
                        If Not moFeladoJegyzekEntity.Kuldemenyek.Contains(xooKuld.Entity) Then
                            If moFeladoJegyzekEntity.Kuldemenyek IsNot Nothing AndAlso moFeladoJegyzekEntity.Kuldemenyek.Count > 0 Then
                                xooKuld.Entity.Sorszam = moFeladoJegyzekEntity.Kuldemenyek.Max(Function(x) x.Sorszam) + 1
                            Else
                                xooKuld.Entity.Sorszam = 1
                            End If
                            moFeladoJegyzekEntity.Kuldemenyek.Add(xooKuld.Entity)
                        End If
                    Next
                Next

                Return ""
            Catch ex As Exception
                ' Rethrows unchanged; Finally releases the lock on every path once Lock has
                ' succeeded, including the early error returns.
                Throw
            Finally
                xoLock.ReleaseLock()
            End Try
        End Function
        ''' <summary>
        ''' Finds the wrapper and item for the source and copies through GetEntityForCopy, then
        ''' delegates with saving enabled. If either is missing, resource text 60 is returned.
        ''' </summary>
        Public Function KuldemenyMasolas(ByVal xSourceEntity As KuldemenyEntity,
                                         ByVal xiDarab As Integer,
                                         ByVal bAlapertelmezettSzallitmanyKezeles As Boolean,
                                         ByVal bArufizetesMasolasa As Boolean) As String
            Dim xSzallitmany As clsDALVORIXSzallitmany = GetSzallitmany(xSourceEntity)
            If xSzallitmany IsNot Nothing Then
                Dim oRegiKuld As clsDALVORIXBase = xSzallitmany.getKuldemeny(xSourceEntity)
                If oRegiKuld IsNot Nothing Then
                    If oRegiKuld.getDijTipus() <> "DARAB" Then
                        Dim bSzallitmanyKezelt As Boolean = xSourceEntity.IsSzallitmanyKezelt
                    End If
                    Return KuldemenyMasolas(oRegiKuld.GetEntityForCopy(bArufizetesMasolasa), xiDarab, xSzallitmany, True, bAlapertelmezettSzallitmanyKezeles)
                End If
            End If
            Return clsResManager.GetString(60)
        End Function

        ''' <summary>
        ''' Adds xiDarab copies. A_175_UZL items that are non-inverse, not at CS and without K_PSZ
        ''' join the given wrapper, rolling over to a new one at 999 items; any other copy gets its
        ''' own new wrapper. The first SetKuldemenyAdatok error returns at once without saving, and
        ''' copies added so far stay in memory. With xiDarab 0 nothing is added, but Save still runs
        ''' when bSave is set.
        ''' </summary>
        Friend Function KuldemenyMasolas(
                        ByVal xSourceEntity As KuldemenyEntity,
                        ByVal xiDarab As Integer,
                        ByVal xoDALVORIXSzallitmany As clsDALVORIXSzallitmany,
                        ByVal bSave As Boolean,
                        ByVal bSzallitmanyKezeles As Boolean) As String
            Dim sError As String = String.Empty

            Try
                Dim bApagySzallKeszult As Boolean = False
                Dim oApagySzallitmany As clsDALVORIXSzallitmany = Nothing ' ha inverz nem NET-es majd csak 2 db másolható belőle szóval új szállítmány kell!! 

                ' hány darab kell 
                For x As Integer = 1 To xiDarab
                    If (xSourceEntity.Alapszolgaltatas = "A_175_UZL" And Not xSourceEntity.Kulonszolgaltatasok.Contains("K_INV") And xoDALVORIXSzallitmany.oCimadat.sKezbesitesHelye <> "CS" And Not xSourceEntity.Kulonszolgaltatasok.Contains("K_PSZ")) Then
                        oApagySzallitmany = xoDALVORIXSzallitmany
                        ' Example: with 998 items the first copy fills the wrapper to 999. The
                        ' next copy finds 999, so the full wrapper is rearranged and a new wrapper
                        ' takes that copy and later ones.
                        If oApagySzallitmany.oKuldemenyek.Count = 999 Then
                            oApagySzallitmany.KulonszolgRendezes()
                            oApagySzallitmany = Me.GetSzallitmany(xoDALVORIXSzallitmany.oCimadat, True, True)
                            xoDALVORIXSzallitmany = oApagySzallitmany
                        End If
                        bApagySzallKeszult = True
                    Else
                        oApagySzallitmany = Me.GetSzallitmany(xoDALVORIXSzallitmany.oCimadat, True, True) ' Új szállítmány jön, ez csak üres szállítmány
                    End If

                    Dim xoKuld As New clsDALVORIXVarazsoltKuldemeny(xSourceEntity.SzolgValtozat, UVFizmod) : xoKuld.oKuldemeny.oSzallitmany = oApagySzallitmany : xoKuld.oKuldemeny.SetMegallapodasFuggoAdatok(moMegallapodas) : xoKuld.oKuldemeny.SetCimadat(oApagySzallitmany.oCimadat) : xoKuld.oKuldemeny.EmailStatus = xSourceEntity.CimiratEmailStatusz
                    sError = xoKuld.SetKuldemenyAdatok(xSourceEntity, moFeladoJegyzekEntity, Nothing, Nothing, True)
                    If sError <> "" Then Return sError

                    ' Entity is cleared before AddKuldemeny, so the copy does not share the source
                    ' instance produced by GetEntityForCopy.
                    xoKuld.oKuldemeny.Entity = Nothing ' mert az feltölt 
                    oApagySzallitmany.AddKuldemeny(xoKuld.oKuldemeny, False)

                    If bApagySzallKeszult Then
                        If oApagySzallitmany.oKuldemenyek.Count > 2 Then
                            bSzallitmanyKezeles = bSzallitmanyKezeles
                        End If
                        oApagySzallitmany.UpdateSzallitmany(bSzallitmanyKezeles)
                    End If

                Next

                ' Only the last wrapper used is rearranged here. Its error text stops the Save
                ' below and is returned.
                If oApagySzallitmany IsNot Nothing Then
                    sError = oApagySzallitmany.KulonszolgRendezes()
                End If

                If bSave AndAlso String.IsNullOrEmpty(sError) Then
                    Dim oLock As ISorszamLock = New clsSorszamLock
                    sError = Save(oLock)
                End If

            Catch
                Throw
            End Try

            Return sError
        End Function

        ''' <summary>
        ''' Between this call and BulkTorlesVeg, KuldemenyTorles removes items without saving.
        ''' </summary>
        Public Sub BulkTorlesKezd()
            mbBulkTorles = True
        End Sub
        ''' <summary>
        ''' Rearranges every wrapper, then saves once; Save's returned text is ignored.
        ''' </summary>
        Public Sub BulkTorlesVeg()
            mbBulkTorles = False
            For Each oSzall As clsDALVORIXSzallitmany In mcolSzallitmanyok
                oSzall.KulonszolgRendezes()
            Next
            Call Save(New clsSorszamLock)
        End Sub


        ''' <summary>
        ''' Groups the entities by wrapper and deletes each group under that wrapper's address lock.
        ''' A failed lock resets the bulk flag and throws; groups handled earlier stay removed in
        ''' memory and unsaved. After all groups, surviving wrappers are rearranged, saved once, and
        ''' have VoltTorles cleared. The result is always empty text.
        ''' </summary>
        Public Function KuldemenyekTorlese(ByVal xEntitysToDelete As IList(Of KuldemenyEntity)) As String
            Dim dictionar As New Dictionary(Of clsDALVORIXSzallitmany, IList(Of KuldemenyEntity))
            mbBulkTorles = True
            For Each xEnt As KuldemenyEntity In xEntitysToDelete
                Dim oSzall As clsDALVORIXSzallitmany = GetSzallitmany(xEnt)
                If Not dictionar.ContainsKey(oSzall) Then
                    dictionar.Add(oSzall, New List(Of KuldemenyEntity))
                End If
                dictionar.Item(oSzall).Add(xEnt)
            Next
            For Each kvPair As KeyValuePair(Of clsDALVORIXSzallitmany, IList(Of KuldemenyEntity)) In dictionar
                Dim ocsimadatlock As ILock = LockCimadat(kvPair.Key.oCimadat)
                If ocsimadatlock Is Nothing Then
                    mbBulkTorles = False
                    Throw New clsCimadatLockException(clsResManager.GetString(70))
                End If
                Try
                    For Each xEnt As KuldemenyEntity In kvPair.Value
                        Dim xoKuldToDelete As clsDALVORIXBase = kvPair.Key.getKuldemeny(xEnt)
                        If xoKuldToDelete IsNot Nothing Then
                            Dim xoKapcsoltCsereApa As clsDALVORIXBase = Nothing
                            Dim xoKapcsoltKuldToDelete As clsDALVORIXSzallitmany = Nothing
                            ' If the item has a partner, every reference to that partner is
                            ' cleared. A bInverzApa item with a K_CSE entry instead searches all
                            ' wrappers for the item that points back at it, and that item is
                            ' removed too.
                            If xoKuldToDelete.oInverzKapcsolodoKuldemenye IsNot Nothing Then
                                ClearKapcsolodoInverz(xoKuldToDelete.oInverzKapcsolodoKuldemenye)
                            Else
                                If xoKuldToDelete.bInverzApa AndAlso xoKuldToDelete.Item("K_CSE") IsNot Nothing Then
                                    'apa nem létezik ez kell keresnünk
                                    For Each xoOtherSzall As clsDALVORIXSzallitmany In mcolSzallitmanyok
                                        For Each oKuldOtherSzall As clsDALVORIXBase In xoOtherSzall.oKuldemenyek
                                            ' When several items point back, the last one found in
                                            ' list order is the one removed.
                                            If oKuldOtherSzall.oInverzKapcsolodoKuldemenye IsNot Nothing AndAlso oKuldOtherSzall.oInverzKapcsolodoKuldemenye.Equals(xoKuldToDelete) Then
                                                xoKapcsoltCsereApa = oKuldOtherSzall
                                                xoKapcsoltKuldToDelete = xoOtherSzall
                                            End If
                                        Next
                                    Next
                                End If
                            End If
                            ' mbBulkTorles is True here, so the second argument is False for every
                            ' removal in this method.
                            kvPair.Key.RemoveKuldemeny(xoKuldToDelete, Not mbBulkTorles, True)
                            kvPair.Key.VoltTorles = True
                            ' A wrapper left with exactly one item is updated at once with False.
                            If kvPair.Key.oKuldemenyek.Count = 1 Then
                                kvPair.Key.UpdateSzallitmany(False)
                            End If
                            If xoKapcsoltKuldToDelete IsNot Nothing AndAlso xoKapcsoltCsereApa IsNot Nothing Then
                                xoKapcsoltKuldToDelete.RemoveKuldemeny(xoKapcsoltCsereApa, Not mbBulkTorles, True)
                                xoKapcsoltKuldToDelete.VoltTorles = True
                                If xoKapcsoltKuldToDelete.oKuldemenyek.Count = 1 Then
                                    xoKapcsoltKuldToDelete.UpdateSzallitmany(False)
                                End If
                            End If

                        End If
                    Next
                Finally
                    If ocsimadatlock IsNot Nothing Then
                        ocsimadatlock.release()
                    End If
                End Try
            Next

            mbBulkTorles = False
            ' Only wrappers still in the list are rearranged and reset, because wrappers can be
            ' removed from it while the groups are processed.
            For Each oSzall As clsDALVORIXSzallitmany In dictionar.Keys
                If mcolSzallitmanyok.Contains(oSzall) Then
                    oSzall.KulonszolgRendezes()
                End If

            Next
            Dim mandatorySave As ISorszamLock = New clsSorszamLock()
            ' The result of Save is ignored, so a lock or update error is not reported to the
            ' caller.
            Me.Save(mandatorySave)
            For Each oSzall As clsDALVORIXSzallitmany In dictionar.Keys
                If mcolSzallitmanyok.Contains(oSzall) Then
                    oSzall.VoltTorles = False
                End If
            Next

            Return ""
        End Function
        ''' <summary>
        ''' Returns resource text 61 when no wrapper or item matches the entity. A failed address
        ''' lock throws clsCimadatLockException, and Finally releases the lock only if it was
        ''' obtained. A Save follows only outside bulk mode and when SorszamLockKell is True;
        ''' otherwise VoltTorles stays True until a later save path clears it.
        ''' </summary>
        Public Function KuldemenyTorles(ByVal xEntitytToDelete As KuldemenyEntity, ByVal SorszamLockKell As Boolean) As String
            Dim oSzall As clsDALVORIXSzallitmany = GetSzallitmany(xEntitytToDelete)
            If oSzall IsNot Nothing Then
                Dim ocsimadatlock As ILock = LockCimadat(oSzall.oCimadat)
                Try
                    If ocsimadatlock Is Nothing Then
                        Throw New clsCimadatLockException(clsResManager.GetString(70))
                    End If
                    Dim xoKuldToDelete As clsDALVORIXBase = oSzall.getKuldemeny(xEntitytToDelete)
                    If xoKuldToDelete IsNot Nothing Then
                        oSzall.RemoveKuldemeny(xoKuldToDelete, Not mbBulkTorles, True)
                        oSzall.VoltTorles = True
                        If oSzall.oKuldemenyek.Count = 1 Then
                            oSzall.UpdateSzallitmany(False)
                        End If
                        If Not mbBulkTorles Then
                            ' Masolasnal 
                            If SorszamLockKell Then
                                Dim oLock As ISorszamLock = New clsSorszamLock()
                                Call Save(oLock)
                                oSzall.VoltTorles = False
                            End If
                        End If
                        Return ""
                    End If
                Finally
                    If ocsimadatlock IsNot Nothing Then
                        ocsimadatlock.release()
                    End If
                End Try
            End If
            Return clsResManager.GetString(61)
        End Function
    End Class
End Namespace
