' Models an extra service whose fee depends on a declared amount, a document type and an optional
' bank account number, plus a percentage surcharge computed from a base fee. Its setters validate
' input and return an empty string on success or a message on failure, rather than raising.
' DijSzamitas captures the base fee, resolves an empty document type from the account number,
' sends the stored amount text as the amount limit, and stores the looked-up fee in Dij.
' KezelesiMod changes the handling mode when the amount exceeds a service parameter for three base
' services.
Imports ClsStr1
Imports ZallaZa.CommonLib
Imports ZallaZa.ImpErt


Namespace DralaTo
    Public Class clsKSzUVT
        Inherits clsIgKulonSzolg

        Private Const csKSzUVT As String = "KSzUVT"
        Private Const csAzonosito As String = "Azonosito"
        Private Const csOsszeg As String = "Osszeg"
        Private Const csBizTipus As String = "BizTipus"
        Private Const csParent As String = "Parent"

        Private msUVLapAzonosito As String
        Private msBizTipus As String = "PUT"
        ''' <summary>
        ''' Passed to KulonszolgDij in DijSzamitas as the fourth argument and exposed through
        ''' ErtekHatar.
        ''' </summary>
        Private mdErtekHatar As Decimal = 0@

        Private msSzamlaszam As String
        Private mdEredetiUVOsszeg As Decimal = 0@

        ''' <summary>
        ''' Gates both the capture of the base fee in SetAlapdijEUtDijhoz and the surcharge in
        ''' dEUtDij; when False, the surcharge is 0.
        ''' </summary>
        Private mbFizdijjalNoveltUV As Boolean = False

        ''' <summary>
        ''' A percentage, so 2.5 means 2.5 percent of the base fee in dEUtDijSzamitas.
        ''' </summary>
        Private miEUtDijSzazalek As Double = 0
        Private mdAlapdij As Decimal = 0@

        Public Property dEredetiUVOsszeg() As Decimal
            Get
                dEredetiUVOsszeg = mdEredetiUVOsszeg
            End Get
            Set(value As Decimal)
                mdEredetiUVOsszeg = value
            End Set
        End Property


        Public Property bFizdijjalNoveltUV() As Boolean     'FizkAlapKedvnovelt
            Get
                bFizdijjalNoveltUV = mbFizdijjalNoveltUV
            End Get
            Set(value As Boolean)
                mbFizdijjalNoveltUV = value
            End Set
        End Property

        ''' <summary>
        ''' mdAlapdij is only overwritten here, never cleared. If the flag is later turned off, the
        ''' old base fee remains, but dEUtDij then returns 0.
        ''' </summary>
        Private Sub SetAlapdijEUtDijhoz()
            'Csak abban az esetben van alapdíj, amikor fizetési kötelezettség is tartozik az UV-höz 
            If bFizdijjalNoveltUV AndAlso Not IgSzolg Is Nothing Then
                mdAlapdij = IgSzolg.FizAlapdij
            End If
        End Sub

        Private ReadOnly Property dAlapDij As Decimal
            Get
                dAlapDij = mdAlapdij
            End Get
        End Property

        ''' <summary>
        ''' Multiplies by the percentage and by 0.01, then rounds through VegosszegKerekit. Example:
        ''' a base fee of 1000 at 2.5 percent gives 25 before rounding. The product is a Double
        ''' because the percentage is a Double.
        ''' </summary>
        Public Function dEUtDijSzamitas(ByVal xAlapDij As Decimal) As Decimal

            Return clsPBFGlobal.VegosszegKerekit(xAlapDij * miEUtDijSzazalek * 0.01)

        End Function

        Public ReadOnly Property dEUtDij() As Decimal
            Get
                ' Uses the base fee captured during the most recent DijSzamitas, so the value is
                ' current only after a fee calculation.
                If bFizdijjalNoveltUV Then
                    'Csak abban az esetben van eUtdij érték, amikor fizetaési kötelezettsége is tartozik az UV-höz
                    dEUtDij = dEUtDijSzamitas(dAlapDij)
                Else
                    dEUtDij = 0
                End If

            End Get
        End Property

        Public Property iEUtDijSzazalek() As Double
            Get
                iEUtDijSzazalek = miEUtDijSzazalek
            End Get
            Set(value As Double)
                miEUtDijSzazalek = value
            End Set
        End Property

        Public ReadOnly Property Egyseg() As String
            Get
                Egyseg = sEgyseg
            End Get
        End Property


        Public Overrides ReadOnly Property Osszeg() As Decimal
            Get
                ' The amount is kept as text in the inherited sErtek. An empty text reads as 0;
                ' anything else is decoded with decodeDecimal.
                Osszeg = If(sErtek = "", 0@, POB.clsPOBCoder.decodeDecimal(sErtek, False))
            End Get
        End Property

        Public ReadOnly Property ErtekHatar() As Decimal
            Get
                ErtekHatar = mdErtekHatar
            End Get
        End Property

        Public ReadOnly Property LapAzonosito() As String
            Get
                LapAzonosito = msUVLapAzonosito
            End Get
        End Property

        Public ReadOnly Property BizTipus() As String
            Get
                BizTipus = msBizTipus
            End Get
        End Property

        ''' <summary>
        ''' Validation is delegated to the service condition for this extra service ID. When the
        ''' condition rejects the value, the limits choose the message. Example: min 1000 and max
        ''' 50000 gives message 39 with both limits; min 0 and max 50000 gives 40 with the maximum
        ''' only; min 1000 and max 0 gives 41; anything else gives the generic message 23.
        ''' </summary>
        Public Function SetOsszeg(ByVal vdOsszeg As Decimal, Optional ByVal vbAdatrogz As Boolean = False) As String

            On Error GoTo Setosszeghiba

            SetOsszeg = ""

            If IgSzolg.IgenybevettSzolg.Feltetel.SetErtek(vdOsszeg, KulonSzolg.sKSzolgId) Then
                If SetOsszeg = "" Then
                    ' The Decimal is stored as text by implicit conversion, and Osszeg decodes it
                    ' again.
                    sErtek = vdOsszeg
                End If
            Else
                Dim lliMinErt As Decimal = IgSzolg.IgenybevettSzolg.Feltetel.MinErtek(KulonSzolg.sKSzolgId)

                Dim lliMaxErt As Decimal = IgSzolg.IgenybevettSzolg.Feltetel.MaxErtek(KulonSzolg.sKSzolgId)

                Dim lsEgyseg As String = ""

                ' When no unit is set, "Ft." is shown in the message, except during data entry
                ' (vbAdatrogz), where the unit is left blank.
                If sEgyseg = "" Then
                    If Not vbAdatrogz Then
                        lsEgyseg = "Ft."
                    End If
                Else
                    lsEgyseg = sEgyseg
                End If

                If (lliMinErt * lliMaxErt) > 0 Then
                    SetOsszeg = String.Format(clsResManager.GetString(39), LCase(KulonSzolg.sNev), CStr(lliMinErt), CStr(lliMaxErt), lsEgyseg)
                ElseIf (lliMinErt = 0) And (lliMaxErt > 0) Then
                    SetOsszeg = String.Format(clsResManager.GetString(40), LCase(KulonSzolg.sNev), CStr(lliMaxErt), lsEgyseg)
                ElseIf (lliMinErt > 0) And (lliMaxErt = 0) Then
                    SetOsszeg = String.Format(clsResManager.GetString(41), LCase(KulonSzolg.sNev), CStr(lliMinErt), lsEgyseg)
                Else
                    SetOsszeg = clsResManager.GetString(23)
                End If

            End If

            Exit Function

Setosszeghiba:
            With Err()
                Call .Raise(.Number, .Source, TypeName(Me) & ".SetOsszeg } " & .Description)
            End With

        End Function

        Public Function SetLapAzonosito(ByVal vsAzonosito As String) As String
            SetLapAzonosito = ""
        End Function

        ''' <summary>
        ''' "", "KAU" and "PUT" are accepted for any service. "UV_AT" and "UV_KP" are accepted only
        ''' when IgSzolg is clsDALVORIXBase. Anything else returns message 42 and keeps the old type.
        ''' </summary>
        Public Function SetBizTipus(ByVal vsBiz As String) As String

            If vsBiz = "" Or vsBiz = "KAU" Or vsBiz = "PUT" Then
                msBizTipus = vsBiz
                SetBizTipus = ""
            Else
                'vsBiz nem üres, vagy nem 'KAU' és nem 'PUT' 
                If TypeOf IgSzolg Is clsDALVORIXBase Then
                    If vsBiz = "" Or vsBiz = "UV_AT" Or vsBiz = "UV_KP" Then
                        msBizTipus = vsBiz
                        ' Switching to UV_KP clears any stored account number; only UV_AT keeps
                        ' it.
                        If vsBiz <> "UV_AT" Then msSzamlaszam = ""
                        SetBizTipus = ""
                    Else
                        SetBizTipus = String.Format(clsResManager.GetString(42), vsBiz)
                    End If
                Else
                    SetBizTipus = String.Format(clsResManager.GetString(42), vsBiz)
                End If
            End If
        End Function

        Public Function SetSzamlaszam(ByVal xsSzamlaszam As String) As String
            Dim lsHiba As String = ""
            ' BankszamlaszamCDV reports the reason in lsHiba on failure; the stored number changes
            ' only when the check passes.
            If clsImpErt.BankszamlaszamCDV(xsSzamlaszam, lsHiba, True) Then
                msSzamlaszam = xsSzamlaszam
                Return ""
            Else
                Return lsHiba
            End If
        End Function

        Public ReadOnly Property Szamlaszam() As String
            Get
                Szamlaszam = msSzamlaszam
            End Get
        End Property

        Public Overrides Function DijSzamitas() As Boolean

            On Error GoTo DijSzamHiba

            ' Refreshes the base fee that dEUtDij later uses.
            SetAlapdijEUtDijhoz()

            Dim lsrSzolgReq As sclsKulonszolgDij = New sclsKulonszolgDij

            lsrSzolgReq.sSzolgCsopKod = KulonSzolg.sSzolgCsopKod
            lsrSzolgReq.sSzolg = KulonSzolg.sKSzolgId
            lsrSzolgReq.sVszlt = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtViszonylat)
            lsrSzolgReq.sRelacio = IgSzolg.DijTenyezo(clsIgenybevettSzolg.EDijTenyezo.dtRelacio)

            ' An empty document type is resolved and written back to msBizTipus. Example: after
            ' SetBizTipus("") and a valid SetSzamlaszam, the first calculation fixes the type to
            ' UV_AT; without an account number it becomes UV_KP.
            If msBizTipus = "" Then
                If msSzamlaszam <> "" Then
                    msBizTipus = "UV_AT"
                Else
                    msBizTipus = "UV_KP"
                End If
            End If

            ' KAU and PUT are not sent to the tariff lookup; only the two UV types reach the
            ' request's document type.
            If msBizTipus = "UV_AT" Or msBizTipus = "UV_KP" Then
                lsrSzolgReq.sBizTipus = msBizTipus
            Else
                lsrSzolgReq.sBizTipus = ""
            End If

            'Meg kell adni az UV árát meghatározó összeget:
            lsrSzolgReq.sOsszeghatarok = sErtek


            Dim liDij As Decimal

            ' The lookup's success becomes the method's result, while Dij is set from liDij either
            ' way.
            DijSzamitas = clsPBFGlobal.KulonszolgDij(Me, lsrSzolgReq, liDij, mdErtekHatar, 0, 0)

            Dij = liDij

            Exit Function

DijSzamHiba:
            With Err()
                ' Re-raises any runtime error with its original number and source, prefixing the
                ' class and method name.
                Call .Raise(.Number, .Source, TypeName(Me) & ".DijSzamitas } " & .Description)
            End With
        End Function


        Public Function SetEgyseg(ByVal vsEgyseg As String) As String

            On Error GoTo EgysHiba

            ' The unit is stored only when the service condition accepts it. Otherwise message 24
            ' is returned and the old unit stays.
            If (IgSzolg.IgenybevettSzolg.Feltetel.SetEgyseg(vsEgyseg, KulonSzolg.sKSzolgId)) Then
                sEgyseg = vsEgyseg
                SetEgyseg = ""
            Else
                SetEgyseg = clsResManager.GetString(24)
            End If
            Exit Function

EgysHiba:
            With Err()
                Call .Raise(.Number, .Source, TypeName(Me) & ".SetEgyseg } " & .Description)
            End With
        End Function

        Public Overrides ReadOnly Property KezelesiMod() As Short
            Get
                KezelesiMod = MyBase.KezelesiMod
                ' For the three listed base services, an amount above the erth_teteles parameter
                ' forces mode 3; otherwise the base class value is kept. Example: with a parameter
                ' of 500000, an amount of 600000 gives mode 3.
                If IgSzolg.AlapSzolg.sSzolgId = "A_175_UZL" Or
                    IgSzolg.AlapSzolg.sSzolgId = "A_176_NET" Or
                    IgSzolg.AlapSzolg.sSzolgId = "A_176_NKP" Then

                    If Osszeg > POB.clsPOBCoder.decodeDecimal(KulonSzolg.GetParam("erth_teteles"), False) Then
                        KezelesiMod = 3
                    End If
                End If
            End Get
        End Property


        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
