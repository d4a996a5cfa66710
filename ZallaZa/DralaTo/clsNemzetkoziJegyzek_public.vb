' Provides the public operations of the dispatch list over its in-memory shipment list. Deletion
' removes shipments together with their documents and customs rows, and also removes inverse
' shipments linked to a deleted partner. Import normalises an entity's extra-service codes,
' validates the entity through the shipment wizard and saves it, while copying builds new
' shipments from one source entity. Save writes every shipment under a sequence-number lock, and
' ImportalasLezaras links unpaired inverse shipments by recipient address before saving.
Imports Cimiratkitolto.Model
Imports Cimiratkitolto.DataRepository

Namespace DralaTo
Partial Public Class clsNemzetkoziJegyzek

    ''' <summary>
    ''' Entities with no loaded shipment skip the in-memory cleanup but stay in the list, so they
    ''' still reach the final repository delete. The caller's list must accept Add because linked
    ''' inverse shipments are appended to it; a fixed-size array would throw NotSupportedException.
    ''' </summary>
    Public Function KuldemenyekTorlese(ByVal xEntitiesToDelete As IList(Of NemzetkoziKuldemenyEntity)) As String

        Dim oEntityInv As NemzetkoziKuldemenyEntity = Nothing
        Dim oNKBaseInv As clsNemzetkoziBase = Nothing
        Dim oInverzek As New List(Of clsNemzetkoziBase)
        For Each oEntity In xEntitiesToDelete
            Dim oNKBase = Me.getKuldemeny(oEntity)
            If oNKBase IsNot Nothing Then
                If oNKBase.oInverzKapcsolodoKuldemenye IsNot Nothing Then
                    ' Clears the link on every shipment that points to the same partner as the
                    ' deleted one, including the deleted shipment itself.
                    Me.ClearKapcsolodoInverz(oNKBase.oInverzKapcsolodoKuldemenye)
                ElseIf oNKBase.bInverzApa Then
                    'azt kell találni meg kitörölni
                    For Each oNemInvers In moKuldemenyek
                        If oNemInvers.oInverzKapcsolodoKuldemenye IsNot Nothing AndAlso oNemInvers.oInverzKapcsolodoKuldemenye.Equals(oNKBase) Then
                            oInverzek.Add(oNemInvers)
                        End If
                    Next

                End If
                Me.moKuldemenyek.Remove(oNKBase)
            Me.moJegyzekRepository.DeleteDokumentumokFromKuldmeny(oEntity, oEntity.Dokumentumok)
            Me.moJegyzekRepository.DeleteVamadatokFromKuldmeny(oEntity, oEntity.Vamadatok)
            End If
        Next
        ' Runs after the outer loop because appending to xEntitiesToDelete while it is being
        ' enumerated would throw. Collected shipments without an Entity are left in memory and are
        ' not deleted.
        For Each oNKBaseInv In oInverzek
            oEntityInv = oNKBaseInv.Entity
            If oEntityInv IsNot Nothing AndAlso oNKBaseInv IsNot Nothing Then
                Me.moKuldemenyek.Remove(oNKBaseInv)
                Me.moJegyzekRepository.DeleteDokumentumokFromKuldmeny(oEntityInv, oEntityInv.Dokumentumok)
                Me.moJegyzekRepository.DeleteVamadatokFromKuldmeny(oEntityInv, oEntityInv.Vamadatok)
                xEntitiesToDelete.Add(oEntityInv)
            End If
        Next


        ' A single repository call deletes all listed shipments, including the appended reverse
        ' shipments.
        Me.moJegyzekRepository.DeleteKuldmenyekFromJegyzek(Me.moFeladoJegyzekEntity, xEntitiesToDelete)


        Return ""

    End Function

    ''' <summary>
    ''' Returns 0 when saved unchanged, 2 when saved after the input was corrected, and 1 on failure
    ''' with the message in sHibaUzenet. Test mode returns only 0 or 1 and adds nothing. xoKuldImp
    ''' is changed in place: its code list is normalised, and after a successful save it is replaced
    ''' by the shipment's own entity.
    ''' </summary>
    Public Function KuldemenyImport(ByRef xoKuldImp As NemzetkoziKuldemenyEntity, ByRef sHibaUzenet As String, ByVal CsakTeszt As Boolean) As Long
        Dim lRetVal As Long
        Dim oRetErr As Long = 0



        ' K_ENY is kept in step with EnyOsszeg, and K_UVT below with UvOsszeg: each code is
        ' present when its amount is positive, absent when the amount is zero, and untouched when
        ' the amount is negative. Example: EnyOsszeg 5000, UvOsszeg 0 and codes [K_UVT] end as
        ' [K_ENY] with oRetErr 2.
        If xoKuldImp.EnyOsszeg > 0 AndAlso Not xoKuldImp.Kulonszolgaltatasok.Contains("K_ENY") Then
            xoKuldImp.Kulonszolgaltatasok.Add("K_ENY")
            oRetErr = 2
        End If

        If xoKuldImp.EnyOsszeg = 0 AndAlso xoKuldImp.Kulonszolgaltatasok.Contains("K_ENY") Then
            xoKuldImp.Kulonszolgaltatasok.Remove("K_ENY")
            oRetErr = 2
        End If

        If xoKuldImp.UvOsszeg > 0 AndAlso Not xoKuldImp.Kulonszolgaltatasok.Contains("K_UVT") Then
            xoKuldImp.Kulonszolgaltatasok.Add("K_UVT")
            oRetErr = 2
        End If

        If xoKuldImp.UvOsszeg = 0 AndAlso xoKuldImp.Kulonszolgaltatasok.Contains("K_UVT") Then
            xoKuldImp.Kulonszolgaltatasok.Remove("K_UVT")
            oRetErr = 2
        End If


        ' A lehivasos list drops K_INV and K_BER, and any other list drops K_LEH.
        If Me.moFeladoJegyzekEntity.IsLehivasos AndAlso xoKuldImp.Kulonszolgaltatasok.Contains("K_INV") Then
            xoKuldImp.Kulonszolgaltatasok.Remove("K_INV")
            oRetErr = 2
        End If

        If Me.moFeladoJegyzekEntity.IsLehivasos AndAlso xoKuldImp.Kulonszolgaltatasok.Contains("K_BER") Then
            xoKuldImp.Kulonszolgaltatasok.Remove("K_BER")
            oRetErr = 2
        End If

        If Not Me.moFeladoJegyzekEntity.IsLehivasos AndAlso xoKuldImp.Kulonszolgaltatasok.Contains("K_LEH") Then
            xoKuldImp.Kulonszolgaltatasok.Remove("K_LEH")
            oRetErr = 2
        End If

        ' K_PSZ is forced to match the agreement's IsPostaszolgalati flag in both directions.
        If Me.moFeladoJegyzekEntity.Megallapodas.IsPostaszolgalati Then
            If Not xoKuldImp.Kulonszolgaltatasok.Contains("K_PSZ") Then
                xoKuldImp.Kulonszolgaltatasok.Add("K_PSZ")
                oRetErr = 2
            End If
        Else
            If xoKuldImp.Kulonszolgaltatasok.Contains("K_PSZ") Then
                xoKuldImp.Kulonszolgaltatasok.Remove("K_PSZ")
                oRetErr = 2
            End If
        End If

        Dim sKuldemenyAzonosito As String = ""
        ' Maps the base service to the variant code the wizard is built with; an unlisted service
        ' leaves the code as an empty string.
        Select Case xoKuldImp.Alapszolgaltatas
            Case "A_122_ECS"
                sKuldemenyAzonosito = "V_CSE_1"
            Case "A_123_EUP"
                sKuldemenyAzonosito = "V_EUP_2"
            Case "A_13_EMS"
                sKuldemenyAzonosito = "V_EMS_1"
            Case "A_121_CSG"
                sKuldemenyAzonosito = "V_CSG_1"
            Case "A_125_HAR"
                sKuldemenyAzonosito = "V_HAR_1"
            Case "A_125_HAI"
                sKuldemenyAzonosito = "V_HAI_1"
        End Select

        Dim oCimadat As New clsNemzetkoziSzallitmanyCimadat(xoKuldImp)
        Dim oVarazslo As New clsNemzetkoziVarazsoltKuldemeny(sKuldemenyAzonosito, "PUT")
        oVarazslo.oKuldemeny.SetMegallapodasFuggoAdatok(Me.moMegallapodas)
        oVarazslo.oKuldemeny.SetCimadat(oCimadat)

        Dim lVarazsloHiba As Long = 1
        Dim sHiba As String = oVarazslo.SetKuldemenyAdatok(xoKuldImp, Me.moFeladoJegyzekEntity, Nothing, lVarazsloHiba, False)

        ' When lVarazsloHiba holds 2 after the call, the import is also marked as corrected.
        If lVarazsloHiba = 2 Then
            oRetErr = 2
        End If

        ' Rebuilt from the normalised list before the test-mode exit, so even a test run leaves
        ' Szolgaltatasos in step. For example, [K_ENY, K_PSZ] becomes "K_ENY,K_PSZ".
        xoKuldImp.Szolgaltatasok = String.Join(",", xoKuldImp.Kulonszolgaltatasok.ToArray)

        If CsakTeszt Then
            sHibaUzenet = sHiba
            ' Test mode reports only whether the wizard produced a message: 0 for none, 1
            ' otherwise.
            Return IIf(String.IsNullOrEmpty(sHibaUzenet), 0, 1)
        End If


        ' A wizard state other than eHelyes is a failure that carries the wizard's message, and
        ' the shipment is not added.
        If oVarazslo.eState = clsNemzetkoziVarazsoltKuldemeny.meNemzetkoziVarazsoltKuldemenyStatusz.eHelyes Then
            If Not Me.moKuldemenyek.Contains(oVarazslo.oKuldemeny) Then
                Dim oSorszamLockDummy = New clsSorszamLockDummy()
                ' The shipment is added before UpdateEntity and is removed again when
                ' UpdateEntity returns an error.
                Me.AddKuldemeny(oVarazslo.oKuldemeny)
                sHiba = oVarazslo.oKuldemeny.UpdateEntity(Me.moFeladoJegyzekEntity, oSorszamLockDummy, xoKuldImp.Dokumentumok, xoKuldImp.Vamadatok, True)
                If sHiba <> "" Then
                    Me.RemoveKuldemeny(oVarazslo.oKuldemeny)
                    sHibaUzenet = sHiba
                    lRetVal = 1
                Else
                    ' Hands the saved entity back to the caller through the ByRef parameter.
                    xoKuldImp = oVarazslo.oKuldemeny.Entity
                    sHibaUzenet = ""
                    If oRetErr = 2 Then
                        lRetVal = 2
                    Else
                        lRetVal = 0
                    End If
                End If
            Else
                lRetVal = 0
            End If
        Else
            sHibaUzenet = sHiba
            lRetVal = 1
        End If
        Return lRetVal
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty string, when the source entity has no loaded shipment;
    ''' otherwise it copies the entity produced by GetEntityForCopy.
    ''' </summary>
    Public Function KuldemenyMasolas(ByVal xSourceEntity As NemzetkoziKuldemenyEntity, ByVal xiDarab As Integer, ByVal bArufizetesMasolasa As Boolean, ByVal bSave As Boolean) As String
        Dim oNKBase As clsNemzetkoziBase
        oNKBase = Me.getKuldemeny(xSourceEntity)
        
        If oNKBase IsNot Nothing Then
            Return KuldemenyMasolas(oNKBase.GetEntityForCopy(bArufizetesMasolasa), xiDarab, bSave)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Each copy is built from the same source entity. The loop stops at the first wizard message,
    ''' and copies made before it remain in the list unsaved. When xiDarab is zero or less no copy
    ''' is made, yet bSave still saves the list.
    ''' </summary>
    Public Function KuldemenyMasolas(ByVal xSourceEntity As NemzetkoziKuldemenyEntity, ByVal xiDarab As Integer, ByVal bSave As Boolean) As String
        Dim sHiba As String = String.Empty

        Try
            For iDb As Integer = 1 To xiDarab
                Dim oVarazslo As New clsNemzetkoziVarazsoltKuldemeny(xSourceEntity.SzolgValtozat, "PUT")

                oVarazslo.oKuldemeny.SetMegallapodasFuggoAdatok(Me.moMegallapodas)

                Dim oCimadat As New clsNemzetkoziSzallitmanyCimadat(xSourceEntity)
                oVarazslo.oKuldemeny.SetCimadat(oCimadat)

                oVarazslo.oKuldemeny.EmailStatus = xSourceEntity.CimiratEmailStatusz

                sHiba = oVarazslo.SetKuldemenyAdatok(xSourceEntity, Me.moFeladoJegyzekEntity, Nothing, 0, True)
                If Not String.IsNullOrEmpty(sHiba) Then Exit For
                ' Clears Entity so the copy is not bound to the source's entity.
                oVarazslo.oKuldemeny.Entity = Nothing
                Me.AddKuldemeny(oVarazslo.oKuldemeny)
            Next

            ' Nothing is saved when a copy failed the wizard's validation.
            If bSave AndAlso String.IsNullOrEmpty(sHiba) Then
                Dim oSorszamLock As New clsSorszamLock
                ' Save writes every shipment in the list, not only the new copies.
                sHiba = Me.Save(oSorszamLock, False)
            End If

        Catch ex As Exception
            Throw
        End Try

        Return sHiba

    End Function

    Public Property oUtoljaraVarazsoltEntitas As NemzetkoziKuldemenyEntity
        Get
            Return moUtoljaraVarazsoltEntitas
        End Get
        Set(value As NemzetkoziKuldemenyEntity)
            moUtoljaraVarazsoltEntitas = value
        End Set
    End Property

    Public Function AddKuldemeny(ByVal xoKuldemeny As clsNemzetkoziBase) As String
        Dim lRetVal As String = String.Empty
        Me.moKuldemenyek.Add(xoKuldemeny)
        Return lRetVal
    End Function

    ''' <summary>
    ''' Takes the lock before the Try, so when locking fails its message is returned and ReleaseLock
    ''' is not called. Otherwise every shipment is written, even after a failure, and only the first
    ''' message is kept. The Finally releases the lock on success, on error and on exception.
    ''' </summary>
    Public Function Save(ByRef xoLock As ISorszamLock, ByVal bImport As Boolean) As String
        Dim sHiba = xoLock.Lock()
        If sHiba <> "" Then Return sHiba

        Try
            For Each oKuldemeny In Me.moKuldemenyek
                Dim dokumentumok As New List(Of NemzetkoziKuldemenyDokumentumEntity)
                Dim vamadatok As New List(Of NemzetkoziKuldemenyVamadatEntity)
                Dim sKuldHiba As String = oKuldemeny.UpdateEntity(Me.moFeladoJegyzekEntity, xoLock, dokumentumok, vamadatok, bImport)
                If sKuldHiba <> "" AndAlso sHiba = "" Then sHiba = sKuldHiba
                ' The two lists passed to UpdateEntity for this shipment are then handed to the
                ' repository together with the shipment's entity.
                Me.moJegyzekRepository.DeleteDokumentumokFromKuldmeny(oKuldemeny.Entity, dokumentumok)
                Me.moJegyzekRepository.DeleteVamadatokFromKuldmeny(oKuldemeny.Entity, vamadatok)
            Next
            Return sHiba
        Catch ex As Exception
            Throw
        Finally
            xoLock.ReleaseLock()
        End Try
    End Function

    Public Sub Reset()
        Dim oSorszamLock As New clsSorszamLock
        ' Saves with a fresh lock and discards the returned message.
        Call Me.Save(oSorszamLock, False)
    End Sub

    Public Enum NemzetkoziKuldemenyTipus
        EuropaPlusz = 1
        EMS = 2
        PostaCsomag = 3
        ElsobbsegiPostaCsomag = 4
        Talvotor = 5
        InverzTalvotor = 6
    End Enum

    Public Function ImportalasLezaras() As String
        Dim oSorszamLock As clsSorszamLock
        Dim oKuld As clsNemzetkoziBase

        ' Only inverse shipments that still have no partner are paired, using the recipient
        ' address; those with no match stay unlinked and are saved as they are.
        For Each oKuld In Me.moKuldemenyek
            If oKuld.isInverz() AndAlso oKuld.oInverzKapcsolodoKuldemenye Is Nothing Then
                'keresunk cimzett alapjan nem inverz kuldot
                oKuld.oInverzKapcsolodoKuldemenye = Me.getNemInverzKuldemeny(oKuld.GetCimzett())
            End If
        Next

        oSorszamLock = New clsSorszamLock
        Return Me.Save(oSorszamLock, False)
    End Function

    Public Sub RemoveKuldemeny(ByVal KuldemenyToRemove As clsNemzetkoziBase)
        ' Removing a shipment that is not in the list does nothing.
        If Me.moKuldemenyek.Contains(KuldemenyToRemove) Then
            Me.moKuldemenyek.Remove(KuldemenyToRemove)
        End If
    End Sub

End Class

''' <summary>
''' Address data compared by value: two instances are equal when their ToString text matches, and
''' GetHashCode hashes that same text, so equality and hashing agree. A Nothing field renders as
''' empty text, so Nothing and an empty string compare equal.
''' </summary>
Public Structure clsNemzetkoziSzallitmanyCimadat

    Public sNev As String
    Public sIrsz As String
    Public sTelepules As String


    Public Sub New(ByVal xoKuldImp As NemzetkoziKuldemenyEntity)
        Me.sIrsz = xoKuldImp.CimzettIrsz
        Me.sTelepules = xoKuldImp.CimzettTelepules
        Me.sNev = xoKuldImp.CimzettNev
    End Sub


    Public Overrides Function GetHashCode() As Integer
        Return Me.ToString.GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean

        ' An object of any other type, including Nothing, is unequal.
        If TypeOf (obj) Is clsNemzetkoziSzallitmanyCimadat Then
            Dim oOb As clsNemzetkoziSzallitmanyCimadat = CType(obj, clsNemzetkoziSzallitmanyCimadat)
            If Me.ToString = oOb.ToString Then Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' For example, Nev A, Irsz 1234 and Telepules B give "A;1234;B".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{Me.sNev};{Me.sIrsz};{Me.sTelepules}"
    End Function

End Structure

Public Class clsAlapszolgValaszto

    Public sSzolgId As String
    Public sNev As String
    Public kuldTipus As clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus

End Class
End Namespace
