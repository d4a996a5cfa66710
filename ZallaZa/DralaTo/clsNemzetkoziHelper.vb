' Copies international shipment document rows and customs rows between entity objects and plain
' field-holder classes, and builds lists of holders from a shipment entity. LoadData fills a
' holder's public fields from one entity. getEntity builds a brand-new entity from those fields
' and attaches it to a parent shipment entity that the caller supplies. The shared functions of
' clsNemzetkoziHelper walk a shipment's Dokumentumok or Vamadatok collection and load one holder
' per row, so a caller can edit holders and turn them back into entities later.
Imports Cimiratkitolto.Model

Namespace DralaTo

Public Class clsNemzetkoziDokumentum
    Public dokumentum_azonosito_szam As String
    Public dokumentum_tipus As Integer
    Public nyomtatvanyszam As String
    Public id As Long
    Public kuld_id As Long
    ''' <summary>
    ''' Every property of the argument is read directly, so passing Nothing throws a
    ''' NullReferenceException before any field is set.
    ''' </summary>
    Public Sub LoadData(ByVal oDokumentumEntity As NemzetkoziKuldemenyDokumentumEntity)
        Me.id = oDokumentumEntity.Id
        Me.kuld_id = oDokumentumEntity.KuldemenyId
        Me.dokumentum_azonosito_szam = oDokumentumEntity.DokumentumAzonositoSzam
        Me.dokumentum_tipus = oDokumentumEntity.DokumentumTipus
        Me.nyomtatvanyszam = oDokumentumEntity.NyomtatvanySzam
    End Sub

    ''' <summary>
    ''' KuldemenyId comes from the parent's Id, not from the stored kuld_id, while Id keeps the
    ''' holder's own value. For example, a holder loaded under shipment 7 and passed a parent with
    ''' Id 9 yields an entity with KuldemenyId 9. The parent must not be Nothing.
    ''' </summary>
    Public Function getEntity(ByVal oKuldemenyEntity As NemzetkoziKuldemenyEntity) As NemzetkoziKuldemenyDokumentumEntity
        Return New NemzetkoziKuldemenyDokumentumEntity With {.Id = Me.id, .Kuldemeny = oKuldemenyEntity,
                                                             .KuldemenyId = oKuldemenyEntity.Id,
                                                             .DokumentumAzonositoSzam = Me.dokumentum_azonosito_szam,
                                                             .DokumentumTipus = Me.dokumentum_tipus,
                                                             .NyomtatvanySzam = Me.nyomtatvanyszam}
    End Function
End Class

Public Class clsNemzetkoziVamadat
    Public aru_megnevzes As String
    Public aru_mennyiseg As Decimal
    Public aru_ertek As Decimal
    Public vam_tarifakod As String
    Public aru_orszag As String
    Public aru_mennyisegiegyseg As String
    Public aru_nettotomegmennyisegiegyseg As Decimal
    Public id As Long
    Public kuld_id As Long


    Public Sub LoadData(ByVal oVamadatEntity As NemzetkoziKuldemenyVamadatEntity)
        Me.aru_megnevzes = oVamadatEntity.AruMegnevezes
        Me.aru_mennyiseg = oVamadatEntity.AruMennyiseg
        Me.aru_ertek = oVamadatEntity.AruErtek
        Me.vam_tarifakod = oVamadatEntity.VamTarifakod
        Me.aru_orszag = oVamadatEntity.SzarmazasiOrszag
        Me.aru_mennyisegiegyseg = oVamadatEntity.AruMennyisegEgysege
        Me.aru_nettotomegmennyisegiegyseg = oVamadatEntity.NettoTomegMennyisegiEgyseg
        Me.id = oVamadatEntity.Id
        Me.kuld_id = oVamadatEntity.KuldemenyId
    End Sub

    ''' <summary>
    ''' Builds the customs entity the same way as the document version: the parent supplies
    ''' Kuldemeny and KuldemenyId, the holder supplies Id and the goods fields, and aru_orszag goes
    ''' back into SzarmazasiOrszag.
    ''' </summary>
    Public Function getEntity(ByVal oKuldemenyEntity As NemzetkoziKuldemenyEntity) As NemzetkoziKuldemenyVamadatEntity
        Return New NemzetkoziKuldemenyVamadatEntity With {.AruMegnevezes = Me.aru_megnevzes,
                                                          .AruMennyiseg = Me.aru_mennyiseg,
                                                          .AruErtek = Me.aru_ertek,
                                                          .VamTarifakod = Me.vam_tarifakod,
                                                          .SzarmazasiOrszag = Me.aru_orszag,
                                                          .AruMennyisegEgysege = Me.aru_mennyisegiegyseg,
                                                          .NettoTomegMennyisegiEgyseg = Me.aru_nettotomegmennyisegiegyseg,
                                                          .Kuldemeny = oKuldemenyEntity,
                                                          .KuldemenyId = oKuldemenyEntity.Id,
                                                          .Id = Me.id}
    End Function
End Class

Public Class clsNemzetkoziHelper


    ''' <summary>
    ''' Returns a new list in the collection's own order. The list is empty rather than Nothing when
    ''' the shipment has no Dokumentumok, so callers can loop without a null check. The shipment
    ''' argument itself must not be Nothing.
    ''' </summary>
    Public Shared Function getDokumentumok(ByVal oKuldemenyEnity As NemzetkoziKuldemenyEntity) As List(Of clsNemzetkoziDokumentum)
        Dim aRetVal As New List(Of clsNemzetkoziDokumentum)
        If oKuldemenyEnity.Dokumentumok IsNot Nothing Then
            For Each oDokumentumEntity In oKuldemenyEnity.Dokumentumok
                Dim oDokumentum As New clsNemzetkoziDokumentum
                oDokumentum.LoadData(oDokumentumEntity)
                aRetVal.Add(oDokumentum)
            Next
        End If

        Return aRetVal
    End Function

    ''' <summary>
    ''' Follows the same pattern for customs rows: one loaded holder per Vamadatok entry, and an
    ''' empty list when that collection is Nothing.
    ''' </summary>
    Public Shared Function getVamadatok(ByVal oKuldemenyEnity As NemzetkoziKuldemenyEntity) As List(Of clsNemzetkoziVamadat)
        Dim aRetVal As New List(Of clsNemzetkoziVamadat)
        If oKuldemenyEnity.Vamadatok IsNot Nothing Then
            For Each oVamadatEntity In oKuldemenyEnity.Vamadatok
                Dim oVamadat As New clsNemzetkoziVamadat
                oVamadat.LoadData(oVamadatEntity)
                aRetVal.Add(oVamadat)
            Next
        End If

        Return aRetVal
    End Function

End Class
End Namespace
