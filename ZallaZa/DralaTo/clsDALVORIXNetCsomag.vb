' Holds a recipient address as a value structure and provides a parcel item class built on
' clsDALVORIXBase. The structure compares addresses through a semicolon-joined string of its
' fields. The class validates and sets sKezbesitesHelye, the storage time (K_ORZ), weight and
' extra services, computes the base fee and builds the item identifier. It shares
' msKezbesitesHelye, Relacio and the two limit fields between the fee lookup and DijTenyezo. Until
' AlapdijSzamitas has run, mdErtekHatar and mdSulyHatar hold only the zero set in the constructor.
Namespace DralaTo
''' <summary>
''' Equality and hashing both go through ToString, so two values with the same field text are
''' interchangeable as dictionary keys.
''' </summary>
Public Structure clsSzallitmanyCimadat
    Public sNev As String
    Public sIrsz As String
    Public sTelepules As String
    Public sKozteruletNev As String
    Public sKozteruletJelleg As String
    Public sHazszam As String
    Public sTelvoTiaNev As String
    Private msKezbesitesHelye As String

    ''' <summary>
    ''' Copies the recipient fields one to one from the imported entity. sKezbesitesHelye is set
    ''' through the property, which fills msKezbesitesHelye.
    ''' </summary>
    Sub New(ByVal xoKuldImp As Cimiratkitolto.Model.KuldemenyEntity)
        sIrsz = xoKuldImp.CimzettIrsz
        sTelepules = xoKuldImp.CimzettTelepules
        sKozteruletNev = xoKuldImp.CimzettKozterulet
        sKozteruletJelleg = xoKuldImp.CimzettKozteruletJelleg
        sHazszam = xoKuldImp.CimzettHazszam
        sKezbesitesHelye = xoKuldImp.KezbHely
        sTelvoTiaNev = xoKuldImp.CimadatMegnevezes
        sNev = xoKuldImp.CimzettNev
    End Sub

    Public Property sKezbesitesHelye As String
        Get
            Return msKezbesitesHelye
        End Get
        Set(ByVal value As String)
            msKezbesitesHelye = value
        End Set
    End Property

    ''' <summary>
    ''' Maps "RA" to "HA" for the comparison key only. Two addresses that differ just by RA versus
    ''' HA produce the same ToString, so they are Equal and hash alike. The stored value is not
    ''' changed.
    ''' </summary>
    Private ReadOnly Property sKezbesitesHelyeKulcshoz As String
        Get
            If sKezbesitesHelye = "RA" Then
                sKezbesitesHelyeKulcshoz = "HA"
            Else
                sKezbesitesHelyeKulcshoz = sKezbesitesHelye
            End If
        End Get
    End Property
    ''' <summary>
    ''' Hashes the same string that Equals compares, which keeps equal values in the same hash
    ''' bucket.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.ToString.GetHashCode
    End Function
    ''' <summary>
    ''' Nothing, or any object of another type, gives False.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is clsSzallitmanyCimadat Then
            With DirectCast(obj, clsSzallitmanyCimadat)
                If Me.ToString = .ToString Then
                    Return True
                End If
            End With
        End If
        Return False
    End Function


    ''' <summary>
    ''' When the given item lists K_CSE and its own sKezbesitesHelye is "PM", only sNev, sIrsz and
    ''' sTelepules must match. For example, the same name, postcode and town with different street
    ''' numbers count as equal here. In every other case the full ToString is compared, as in
    ''' Equals.
    ''' </summary>
    Public Overloads Function Equals2(ByVal obj As Object, oCserecsomag As clsDALVORIXBase) As Boolean
        If TypeOf obj Is clsSzallitmanyCimadat Then
            With DirectCast(obj, clsSzallitmanyCimadat)
                If oCserecsomag.listKulonszolgaltatasok.Contains("K_CSE") And oCserecsomag.sKezbesitesHelye = "PM" Then
                    If Me.sNev = .sNev AndAlso Me.sIrsz = .sIrsz AndAlso Me.sTelepules = .sTelepules Then
                        Return True
                    End If
                Else
                    If Me.ToString = .ToString Then
                        Return True
                    End If
                End If
            End With
        End If
        Return False
    End Function

    ''' <summary>
    ''' Field order is fixed. The last slot holds the mapped key value, not the raw
    ''' sKezbesitesHelye. Fields that are Nothing format as empty text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim osszeg As String
        osszeg = String.Format("{0};{1};{2};{3};{4};{5};{6};{7}", sNev, sIrsz, sTelepules, sKozteruletNev, sKozteruletJelleg, sHazszam, sTelvoTiaNev, sKezbesitesHelyeKulcshoz)

        Return osszeg
    End Function
End Structure
Public Class clsDALVORIXNetCsomag
    Inherits clsDALVORIXBase
    ''' <summary>
    ''' Passed with the fee to clsPBFGlobal.AlapszolgDij in BAlapDijszamitas. Apart from the
    ''' constructor, no other member of this class writes these two fields.
    ''' </summary>
    Private mdErtekHatar As Decimal
    Private mdSulyHatar As Decimal
    ''' <summary>
    ''' Empty override, so nothing is updated for this item type.
    ''' </summary>
    Protected Friend Overrides Sub UpdateEntity()

    End Sub

    Public Overrides Property FizAlapdij As Decimal
        Get
            Return MyBase.FizAlapdij
        End Get
        Set(ByVal value As Decimal)
            MyBase.FizAlapdij = value
        End Set
    End Property

    ''' <summary>
    ''' An empty result from FizdijSzamitas(True) means the calculation succeeded. In that case the
    ''' fee is read from IgenybevettSzolg.FizDij and FizdijSzamitas(False) is then called. Any other
    ''' result gives 0. Errors are re-raised with the same number and source, prefixed with the
    ''' method name.
    ''' </summary>
    Public Overrides Function Porto() As Decimal
        On Error GoTo Hiba
        With Me
            If .FizdijSzamitas(True) = "" Then
                Porto = .IgenybevettSzolg.FizDij
                .FizdijSzamitas(False)
            Else
                Porto = 0
            End If
        End With
        Exit Function
Hiba:
        Err.Raise(Err.Number, Err.Source, "Porto } " & Err.Description)
    End Function

    Public ReadOnly Property ErtekHatar As Decimal
        Get
            Return mdErtekHatar
        End Get
    End Property

    Public ReadOnly Property SulyHatar As Decimal
        Get
            Return mdSulyHatar
        End Get
    End Property

    Public Sub New()
        mdErtekHatar = 0
        mdSulyHatar = 0
    End Sub

    ''' <summary>
    ''' Returns "" whatever happens in Init.
    ''' </summary>
    Public Overloads Overrides Function Initialize(Optional ByVal sSzolgId As String = "") As String
        Init(sSzolgId, Me)
        Return ""
    End Function

    ''' <summary>
    ''' Scans the KEZBHELY choice list for the first entry whose sKod matches and whose sParam is
    ''' not "A_175". That entry decides the result. If no entry matches, message 64 is returned.
    ''' Only "", RA, HA, PM, PP and CS are accepted. For example, "PM" accepted by the service
    ''' condition, with every chosen extra service still available, is stored and "" is returned.
    ''' </summary>
    Public Overrides Function SetKezbesitesHelye(sKezbHely As String) As String
        For Each oKezbHely As ClsStr1.sclsBOFelsorolasok In DralaTo.clsPBFGlobal.ValasztoListaElemek("KEZBHELY").Values
            With oKezbHely
                If .sParam <> "A_175" AndAlso .sKod = sKezbHely Then
                    Select Case sKezbHely
                        Case "", "RA", "HA", "PM", "PP", "CS"
                            If IgenybevettSzolg.Feltetel.SetKezbesitesiMod(sKezbHely) Then
                                ' The mode is already switched at this point. Any extra service
                                ' that is no longer Igenybeveheto makes the change fail.
                                For Each oKSzolg As clsIgKulonSzolg In IgenybevettKSzolgok.Values
                                    If Not oKSzolg.Igenybeveheto Then
                                        ' Rolls back to the previous mode. This works because
                                        ' msKezbesitesHelye is only overwritten after this loop.
                                        IgenybevettSzolg.Feltetel.SetKezbesitesiMod(msKezbesitesHelye)
                                        SetKezbesitesHelye = clsResManager.GetString(84)
                                        Exit Function
                                    End If
                                Next
                                msKezbesitesHelye = sKezbHely
                                SetKezbesitesHelye = ""
                            Else
                                SetKezbesitesHelye = clsResManager.GetString(85)
                            End If
                        Case Else
                            SetKezbesitesHelye = clsResManager.GetString(86)
                    End Select
                    Exit Function
                End If
            End With
        Next
        SetKezbesitesHelye = clsResManager.GetString(64)
    End Function

    ''' <summary>
    ''' Returns message 65 when the weight exceeds the b_sulyh_hkezb parameter and the recipient's
    ''' postcode has bHazKezb set. Val gives 0 for an empty parameter, so then any positive weight
    ''' exceeds it.
    ''' </summary>
    Public Function KezbesitesHelyeEllenorzes() As String
        KezbesitesHelyeEllenorzes = ""
        If Val(IgenybevettSzolg.AlapSzolg.GetParam("b_sulyh_hkezb")) < Suly Then
            If MyBase.GetCimzett.Iranyitoszam.bHazKezb Then
                KezbesitesHelyeEllenorzes = clsResManager.GetString(65)
            End If
        End If
    End Function

    Public Overrides Function KulondijSzamitas() As Boolean
        Return MyBase.KulondijSzamitas
    End Function

    Public Overrides Function AlapdijSzamitas() As String
        Dim dDij As Decimal
        ' CInt rounds halves to even, so weights 2.5 and 3.5 become 2 and 4 before the fee lookup.
        AlapdijSzamitas = BAlapDijszamitas(CInt(Suly), dDij)
        IgenybevettSzolg.Alapdij = dDij
    End Function

    ''' <summary>
    ''' Builds the lookup key from the service, Viszonylat and the rounded weight. Delivery place
    ''' and size are added only for Relacio "B". The lookup receives the two limit fields along with
    ''' the fee. Exceptions are rethrown with the type and method name prefixed.
    ''' </summary>
    Private Function BAlapDijszamitas(ByRef vlSuly As Integer, ByRef vdDij As Decimal) As String
        Try
            Dim oszolgDij As New ClsStr1.sclsAlapszolgDij
            oszolgDij.sSzolg = IgenybevettSzolg.AlapSzolg.sSzolgId
            oszolgDij.sVszlt = Viszonylat
            oszolgDij.sSulyhatarok = vlSuly
            If Relacio = "B" Then
                oszolgDij.sKezbHely = msKezbesitesHelye
                oszolgDij.sMeret = msMeret
            End If
            clsPBFGlobal.AlapszolgDij(Me, oszolgDij, vdDij, mdErtekHatar, mdSulyHatar)
            oszolgDij = Nothing
        Catch ex As Exception
            Throw New Exception(Me.GetType().ToString() & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "} " & ex.Message, ex.InnerException)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Answers each fee factor from this item's own state and passes unlisted factors to the base.
    ''' dtKezbHely is blank for Relacio "K". dtDijTipus is always "DB". The decimal limits come back
    ''' as text, "0" before any fee calculation.
    ''' </summary>
    Public Overrides Function DijTenyezo(Optional ByVal eTenyezo As clsIgenybevettSzolg.EDijTenyezo = clsIgenybevettSzolg.EDijTenyezo.dtViszonylat) As String
        On Error GoTo Hiba
        With Me
            Select Case eTenyezo
                Case clsIgenybevettSzolg.EDijTenyezo.dtSuly
                    DijTenyezo = .Suly
                Case clsIgenybevettSzolg.EDijTenyezo.dtKezbHely
                    If .Relacio = "K" Then Return ""
                    Return .msKezbesitesHelye
                Case clsIgenybevettSzolg.EDijTenyezo.dtMeret
                    Return .msMeret
                Case clsIgenybevettSzolg.EDijTenyezo.dtErtekHatar
                    Return .mdErtekHatar
                Case clsIgenybevettSzolg.EDijTenyezo.dtSulyHatar
                    Return .mdSulyHatar
                Case clsIgenybevettSzolg.EDijTenyezo.dtKezbIdo
                    Return .sKezbIdo
                Case clsIgenybevettSzolg.EDijTenyezo.dtDijTipus
                    Return ("DB")
                Case Else
                    Return MyBase.DijTenyezo(eTenyezo)
            End Select
        End With
        Exit Function
Hiba:
        Err.Raise(Err.Number, Err.Source, "DijTenyezo } " & Err.Description)
    End Function

    ''' <summary>
    ''' An empty value removes K_ORZ if it is present. Any other value needs a delivery place to be
    ''' set. The value must appear exactly in the comma-separated orz_ido_ parameter of A_176_NKP
    ''' for that place, with spaces removed. For example, "5, 10" becomes "5,10", so "10" is
    ''' accepted.
    ''' </summary>
    Public Overrides Function SetOrzido(ByVal newValue As String) As String
        SetOrzido = ""
        Try
            Dim oKulSzol As clsKulonszolg
            Select Case newValue
                Case "" ' orzoido törlése
                    If Me("K_ORZ") IsNot Nothing Then
                        ' SetOrzido is passed to the lookup and then tested for "". A non-empty
                        ' value stops the removal.
                        oKulSzol = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_ORZ", SetOrzido)
                        If SetOrzido = "" AndAlso Not oKulSzol Is Nothing Then
                            SetOrzido = EltavolitKSzolgot(oKulSzol)
                        End If
                    End If


                Case Else
                    If sKezbesitesHelye = "" Then
                        SetOrzido = clsResManager.GetString(64)
                        Exit Function
                    End If

                    Dim sOrzIdok As String = Replace(clsPBFGlobal.gcolAlapSzolgok("A_176_NKP").GetParam("orz_ido_" & sKezbesitesHelye), " ", "")

                    If sOrzIdok <> "" AndAlso Array.IndexOf(sOrzIdok.Split(","c), newValue) > -1 Then
                        If Me("K_ORZ") Is Nothing Then  'nincs még érték
                            ' Adds K_ORZ only if it is missing, so calling again with a new time
                            ' just overwrites sErtek below.
                            oKulSzol = clsPBFGlobal.GetKulonSzolg(AlapSzolg.sSzolgId, "K_ORZ", SetOrzido)
                            If SetOrzido = "" AndAlso Not oKulSzol Is Nothing Then
                                SetOrzido = UjKulonszolg(oKulSzol)
                            End If
                        End If

                        If SetOrzido = "" Then
                            Dim oOrz As clsIgKulonSzolg = Me("K_ORZ")
                            If oOrz IsNot Nothing Then
                                oOrz.sErtek = newValue
                            End If
                        End If
                    Else
                        SetOrzido = clsResManager.GetString(66)
                    End If
            End Select
        Catch ex As Exception
            Throw New Exception(Me.GetType().ToString() & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "} " & ex.Message, ex.InnerException)
        End Try
    End Function


    ''' <summary>
    ''' Returns 0 unless Relacio is "B". Otherwise it returns the st_also_hatar parameter converted
    ''' to Int16. A value outside the Int16 range raises an error, which is re-raised with the type
    ''' name.
    ''' </summary>
    Public Function MeretHatar() As Int16
        On Error GoTo Hiba
        MeretHatar = 0
        If Relacio <> "B" Then Exit Function
        MeretHatar = Val(IgenybevettSzolg.AlapSzolg.GetParam("st_also_hatar"))
        Exit Function
Hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".MeretHatar } " & Err.Description)
    End Function

    ''' <summary>
    ''' Refuses to remove an extra service found in the base service's sAlapKSzolgok and returns
    ''' message 67 with its name. Any other service goes to the base removal.
    ''' </summary>
    Public Overrides Function KulonszolgTorol(ByVal oKulonszolg As clsKulonszolg, Optional ByVal sParam As String = "") As String
        KulonszolgTorol = ""
        Try
            If AlapSzolg.sAlapKSzolgok.IndexOf(oKulonszolg.sKSzolgId) > -1 Then
                KulonszolgTorol = String.Format(clsResManager.GetString(67), oKulonszolg.sNev)
            Else
                KulonszolgTorol = MyBase.KulonszolgTorol(oKulonszolg, sParam)
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().ToString() & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "} " & ex.Message, ex.InnerException)
        End Try
    End Function

    ''' <summary>
    ''' Checks the service against the current delivery place, with sExtra fixed to "0".
    ''' </summary>
    Public Overrides Function ValaszthatoKulonszolgEllenorzes(ByRef xoKsz As clsKulonszolg) As Boolean
        Return clsPBFGlobal.IsKszolgErtelmezettKezbHelyExtraEseten(xoKsz.sKSzolgId, xoKsz.sSzolgCsopKod, New clsKezbHelyExtra With {.sKezbHely = sKezbesitesHelye, .sExtra = "0"})
    End Function

    Public Overrides Function UjKulonszolg(ByVal oKulonszolg As clsKulonszolg, Optional ByVal sParam As String = "") As String
        UjKulonszolg = MyBase.UjKulonszolg(oKulonszolg, sParam)
        ' Runs whatever the base returned. The Nothing check covers the case where K_UVT was not
        ' actually added.
        If oKulonszolg.sKSzolgId = "K_UVT" AndAlso Me("K_UVT") IsNot Nothing Then
            DirectCast(Me("K_UVT"), clsKSzUVT).SetBizTipus(moSzallitmany.UVFizmod)
        End If
    End Function

    ''' <summary>
    ''' Concatenates a prefix, sDME, the sequence number and its check digit, "001", the recipient
    ''' postcode and six amount digits. The prefix is PH for UV_AT, PL for another K_UVT type, or PG
    ''' when there is no K_UVT. The result is stored in msAzonosito and returned.
    ''' </summary>
    Public Overrides Function UpdateAzonosito(iSorszam As Int64) As String
        Dim sKuldemenyAzonosito As String = ""
        Dim sszlazonosito As String = ""
        Dim ssorszam As String = ""
        Dim sKezbIrsz As String = ""
        Dim sAtvFizmod As String = ""

        Dim ouvt As clsKSzUVT = DirectCast(Me("K_UVT"), clsKSzUVT)

        'K_UVT esetén
        If Not ouvt Is Nothing Then
            If ouvt.BizTipus = "UV_AT" Then
                sKuldemenyAzonosito = "PH"
            Else
                sKuldemenyAzonosito = "PL"
            End If
        Else
            'Egyébként
            sKuldemenyAzonosito = "PG"
        End If

        sszlazonosito = oMegallapodas.sDME

        ' Sequence 42 becomes "0000042" here, and the check digit is appended next. Numbers longer
        ' than seven digits are not shortened.
        ssorszam = iSorszam.ToString.PadLeft(7, "0")

        ssorszam = ssorszam & clsPBFGlobal.GetCdvFromRagszam(ssorszam).ToString

        sKezbIrsz = GetCimzett.sIrsz

        ' Amounts above 999999 do not fit six digits and are written as "000000". Format "#"
        ' rounds to a whole number and gives "" for 0, which pads to "000000".
        If dUVOsszeg > 999999 Then
            sAtvFizmod = "000000"
        Else
            sAtvFizmod = dUVOsszeg.ToString("#").PadLeft(6, "0")
        End If

        msAzonosito = sKuldemenyAzonosito & sszlazonosito & ssorszam & "001" & sKezbIrsz & sAtvFizmod

        Return msAzonosito
    End Function

    ''' <summary>
    ''' A weight of zero is rejected with message 68. Every other weight, including a negative one,
    ''' goes to the base.
    ''' </summary>
    Public Overrides Function SetSuly(ByRef dSuly As Decimal) As String
        SetSuly = ""
        If dSuly = 0 Then
            SetSuly = clsResManager.GetString(68)
        Else
            SetSuly = MyBase.SetSuly(dSuly)
        End If
    End Function


End Class
End Namespace
