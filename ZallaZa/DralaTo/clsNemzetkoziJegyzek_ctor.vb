' Builds the in-memory model of an international dispatch list from its entity and its repository.
' The constructor rejects a list that has no agreement. Load then fills the agreement settings
' from the list entity and the current user and calls ReloadKuldemenyek, which turns each stored
' shipment entity into a shipment object with its fees computed and links inverse shipments to
' their partners. getKuldemeny finds a loaded shipment by entity, and the remaining functions hand
' out wizard objects bound to this list.
Imports Cimiratkitolto.Model
Imports ClsStr1
Imports Cimiratkitolto.DataRepository

Namespace DralaTo

    Partial Public Class clsNemzetkoziJegyzek


        Private moFeladoJegyzekEntity As NemzetkoziFeladojegyzekEntity
        Private moJegyzekRepository As INemzetkoziFeladojegyzekRepository

        Private mJegyzekId As Integer
        Private moMegallapodas As sclsMegallapodas
        ''' <summary>
        ''' Working set of shipment objects used by lookup, deletion, import and saving.
        ''' ReloadKuldemenyek replaces the whole list, so objects obtained before a reload are no
        ''' longer part of it.
        ''' </summary>
        Private moKuldemenyek As List(Of clsNemzetkoziBase)
        Private moUtoljaraVarazsoltEntitas As NemzetkoziKuldemenyEntity


        Public ReadOnly Property oFeladoJegyzekEntity As NemzetkoziFeladojegyzekEntity
            Get
                Return moFeladoJegyzekEntity
            End Get
        End Property

        Public Sub New(ByVal xoFeladojegyzek As NemzetkoziFeladojegyzekEntity, ByVal xoRepo As INemzetkoziFeladojegyzekRepository)
            ' Checked first because Load reads Megallapodas.IsExtra and Megallapodas.Azonosito.
            If xoFeladojegyzek.Megallapodas Is Nothing Then
                Throw New Exception(clsResManager.GetString(59L))
            End If
            Me.moFeladoJegyzekEntity = xoFeladojegyzek
            Me.moJegyzekRepository = xoRepo
            Me.Load()
        End Sub

        ''' <summary>
        ''' Each shipment receives the agreement data and the address data before
        ''' SetKuldemenyAdatok. Entity is assigned after that call, so the object stays bound to the
        ''' stored entity whatever the call set; the three fee calculations then run in base, extra,
        ''' payment order.
        ''' </summary>
        Public Sub ReloadKuldemenyek()
            Me.moKuldemenyek = New List(Of clsNemzetkoziBase)

            For Each oKuldemenyEntity In Me.moFeladoJegyzekEntity.Kuldemenyek
                Dim oVarazslo As New clsNemzetkoziVarazsoltKuldemeny(oKuldemenyEntity.SzolgValtozat, "PUT")
                oVarazslo.oKuldemeny.SetMegallapodasFuggoAdatok(moMegallapodas)
                Dim oCimadat As New clsNemzetkoziSzallitmanyCimadat(oKuldemenyEntity)
                oVarazslo.oKuldemeny.SetCimadat(oCimadat)
                oVarazslo.SetKuldemenyAdatok(oKuldemenyEntity, oFeladoJegyzekEntity, Nothing, 0, False)
                oVarazslo.oKuldemeny.Entity = oKuldemenyEntity
                oVarazslo.oKuldemeny.AlapdijSzamitas()
                oVarazslo.oKuldemeny.KulondijSzamitas()
                oVarazslo.oKuldemeny.FizdijSzamitas(False)
                Me.moKuldemenyek.Add(oVarazslo.oKuldemeny)
            Next
            ' Runs only after the loop because each inverse shipment looks up its partner by
            ' Ragszam in the finished list; a partner later in the list would otherwise be missed.
            Me.UpdateInverzKapcsolodoKuldemenyek()
        End Sub

        ''' <summary>
        ''' Needs moFeladoJegyzekEntity already set, and moMegallapodas must be built before
        ''' ReloadKuldemenyek hands it to every shipment. sExtra is "1" when the agreement IsExtra
        ''' and "0" otherwise, and the function always returns an empty string.
        ''' </summary>
        Private Function Load() As String
            Me.mJegyzekId = Me.moFeladoJegyzekEntity.Id

            Me.moMegallapodas = New sclsMegallapodas
            Me.moMegallapodas.bETV = True
            Me.moMegallapodas.sEUV = "2"
            Me.moMegallapodas.sExtra = If(Me.moFeladoJegyzekEntity.Megallapodas.IsExtra, "1", "0")
            Me.moMegallapodas.sFizMod = "1"
            Me.moMegallapodas.sMegallId = Me.moFeladoJegyzekEntity.Megallapodas.Azonosito
            Me.moMegallapodas.sPh = "1"
            Me.moMegallapodas.sUgyfelId = FelhasznaloEntity.AktualisFelhasznalo.Azonosito
            Me.moMegallapodas.sDME = FelhasznaloEntity.AktualisFelhasznalo.UgyfelKod

            ReloadKuldemenyek()

            Return ""
        End Function


        ''' <summary>
        ''' Each shipment is tested against Entity first and then ImportEntity, and the first match
        ''' wins. The match receives the current agreement data before it is returned, and Nothing
        ''' is returned when no shipment matches.
        ''' </summary>
        Public Function getKuldemeny(ByVal xoKuldE As NemzetkoziKuldemenyEntity) As clsNemzetkoziBase
            For Each oKuld In Me.moKuldemenyek
                If oKuld.Entity IsNot Nothing AndAlso oKuld.Entity.Equals(xoKuldE) Then
                    oKuld.SetMegallapodasFuggoAdatok(Me.moMegallapodas)
                    Return oKuld
                End If

                If oKuld.ImportEntity IsNot Nothing AndAlso oKuld.ImportEntity.Equals(xoKuldE) Then
                    oKuld.SetMegallapodasFuggoAdatok(Me.moMegallapodas)
                    Return oKuld
                End If
            Next
            Return Nothing
        End Function


        Public Function UjKuldemeny() As clsNemzetkoziVarazslo
            Return New clsNemzetkoziVarazslo(Me)
        End Function

        Public Function KuldemenyModositas(ByVal xoKuldE As NemzetkoziKuldemenyEntity) As clsNemzetkoziVarazslo
            Return New clsNemzetkoziVarazslo(Me, xoKuldE)
        End Function

        Public Function UjInverzKuldemeny(ByVal refSorszam As Long) As clsNemzetkoziVarazslo
            Return New clsNemzetkoziVarazslo(Me, refSorszam)
        End Function

        ''' <returns>A címzetthez kiválasztható (érvényes) alapszolgáltatások kódját (vesszővel elválasztva)</returns>
        Public Function CimadathozValaszthatoAlapszolgaltatasok() As String

            Return ""
        End Function

    End Class
End Namespace
