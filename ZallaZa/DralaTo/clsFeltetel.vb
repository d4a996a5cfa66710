' Holds one base service id, a set of string-coded conditions and a collection of extra services
' keyed by their sKSzolgId, and checks changes against the shared condition tree
' clsPBFGlobal.gsoSzolgFeltetelFa. Each Set method stores its new value, runs Check, and puts the
' old value back when Check returns False, so a rejected value is not kept. SetSzolgId has to run
' first, because every other setter refuses to work while the base id is empty. SetFaInput builds
' the positional input for the base row and for a single extra service, and KulonSzolgEllenorzes
' builds the input for each extra service; the tree reads these lists by position, so their order
' must not change. The Ertelmezett, Min and Max queries run the tree in collect-all mode and
' derive the allowed relations, currencies, countries and limits from the matched clsSzolgFeltetel
' records.
Imports ClsStr1
Imports ClsStr1.POB

Namespace DralaTo
Public Class clsFeltetel
  Private Const cErrNincsSzolgMegadva As Decimal = vbObjectError + 1

  ' Szolgáltatás azonosító
  Private msSzolgID As String

  ' A megadott típusú reláció
  Private msRelacio As String
  ' Ország azonosító
  Private msOrszag As String
  ' Kedvezménysáv azonosító
  Private msKedvezm As String
  ' Szállítási mód azonosító
  Private msSzallmod As String
  ' Vakval vagy vengyzoletes 
  Private msVakValEll As String
  ' Szállítói telefonon értesítés
  Private msSzlaTel As String
  ' Kézbesítési idő
  Private msKezbIdo As String
  ' Mértékegység
  Private msEgyseg As String
  ' Érték - ha van
  Private msErtek As String
  ' Súly - ha van
  Private msSuly As String
  ' Fizetési mód
  Private msFizetesiMod As String
  ' Kézbesítési mód
  Private msKezbesitesMod As String
  ' Extra kezelés 
  Private msExtraKezeles As String
  ' Inout 0 ill 1
  Private msBPUT0T1 As String

  ' A kulönszolgáltatásokat az alábbi gyüűjtemény tartalmazza.
  Private moKulonSzolgok As New colboIgKulonSzolg

  ''' <summary>
  ''' An empty id throws. The same id as before returns True at once, with no check. A new id is
  ''' kept only if every extra service's group code accepts it through clsPBFGlobal.gInCsoport and
  ''' the full Check then passes. Otherwise the previous id is restored and False is returned.
  ''' </summary>
  Public Function SetSzolgId(sSzolgId As String) As Boolean
    On Error GoTo hiba
    '  Kötelező paraméter amíg nem propertyk rendszere
    If sSzolgId = "" Then
      Throw New Exception(String.Format(clsResManager.GetString(11), sSzolgId))
    End If
    If msSzolgID <> sSzolgId Then
      Dim sSzolgSave As String
      Dim bVolt As Boolean
      sSzolgSave = msSzolgID
      msSzolgID = sSzolgId
      bVolt = True

      ' The first extra service whose sSzolgCsopKod does not accept the new id ends the loop, and
      ' the change is undone without running Check at all.
      For Each koSzolg As clsIgKulonSzolg In moKulonSzolgok
        If clsPBFGlobal.gInCsoport(koSzolg.KulonSzolg.sSzolgCsopKod, sSzolgId) = False Then
          bVolt = False
          Exit For
        End If
      Next
      If bVolt = True Then
        Dim sErrUzenet As String = ""
        ' sErrUzenet is an empty string, so it lands in Check's sSzolgId parameter and the full
        ' check of the base row plus every extra service runs.
        bVolt = Check(sErrUzenet)
      End If
      If bVolt = False Then
        msSzolgID = sSzolgSave
      End If
      Return bVolt
    End If
    Return True
' The Throw statements above also arrive here, because On Error GoTo is active. The error is
' raised again with its number kept and the class and method name put before its description, and
' the other handlers follow the same pattern.
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetSzolgId } " & Err.Description)
  End Function

  Public Function SetRelacio(sRelacio As String) As Boolean
    On Error GoTo hiba
    ' This base-id guard appears in every setter below. Here it throws. In the Try-based setters
    ' near the end of the class, the same Throw is caught and they return False.
    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If
    ' Only "B", "K" or "" are accepted, and "" clears the relation. Any other value, for example
    ' "X", throws before the field is touched.
    If sRelacio <> "B" And sRelacio <> "K" And sRelacio <> "" Then
      Throw New Exception(String.Format(clsResManager.GetString(10), sRelacio))
    End If
    If msRelacio <> sRelacio Then
      Dim sRelacioSave As String
      sRelacioSave = msRelacio
      msRelacio = sRelacio
      Dim bVolt As Boolean
      ' Check() with no arguments reads the fields directly. The new value therefore has to be in
      ' place before the call, and it must be restored after a failure, or the rejected relation
      ' would stay.
      bVolt = Check()
      If bVolt = False Then
        msRelacio = sRelacioSave
      End If
      ' The result is set through the function name so that control reaches Exit Function and
      ' leaves before the hiba label.
      SetRelacio = bVolt
    Else
      Return True
    End If

    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetRelacio } " & Err.Description)
  End Function

  ''' <summary>
  ''' Any country string is accepted here without a format test, so only the tree decides whether it
  ''' fits the other conditions.
  ''' </summary>
  Public Function SetOrszag(sOrszag As String) As Boolean
    On Error GoTo hiba
    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If
    If msOrszag <> sOrszag Then
      Dim sOrszagSave As String
      sOrszagSave = msOrszag
      msOrszag = sOrszag
      Dim bVolt As Boolean
      bVolt = Check()
      If bVolt = False Then
        msOrszag = sOrszagSave
      End If
      SetOrszag = bVolt
    Else
      Return True
    End If
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetOrszag } " & Err.Description)
  End Function

  Public Function SetKedvezm(sKedvezm As String) As Boolean
    On Error GoTo hiba

    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If

    ' The allowed discount codes depend on the base id. Under "A_114_CRE" they are "1", "2", "3"
    ' or "". Under any other id they are "1", "0" or "". For example, "3" passes under A_114_CRE
    ' but throws under any other base id.
    If msSzolgID = "A_114_CRE" Then
      If sKedvezm <> "1" And sKedvezm <> "2" And sKedvezm <> "3" And sKedvezm <> "" Then
        Throw New Exception(String.Format(clsResManager.GetString(9), sKedvezm))
      End If
    Else
      If sKedvezm <> "1" And sKedvezm <> "0" And sKedvezm <> "" Then
        Throw New Exception(String.Format(clsResManager.GetString(9), sKedvezm))
      End If
    End If

    If msKedvezm <> sKedvezm Then
      Dim sKedvezmSave As String
      sKedvezmSave = msKedvezm
      msKedvezm = sKedvezm
      Dim bVolt As Boolean
      bVolt = Check()
      If bVolt = False Then
        msKedvezm = sKedvezmSave
      End If
      SetKedvezm = bVolt
    Else
      Return True
    End If
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetKedvezm } " & Err.Description)
  End Function

  ''' <summary>
  ''' There is no format test on the shipping mode; it is checked only through the tree.
  ''' </summary>
  Public Function SetSzallMod(sSzallMod As String) As Boolean
    On Error GoTo hiba
    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If

    If msSzallmod <> sSzallMod Then
      Dim sSzallSave As String
      sSzallSave = msSzallmod
      msSzallmod = sSzallMod
      Dim bVolt As Boolean
      bVolt = Check()
      If bVolt = False Then
        msSzallmod = sSzallSave
      End If
      SetSzallMod = bVolt
    Else
      Return True
    End If
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetSzallMod } " & Err.Description)
  End Function

  ''' <summary>
  ''' "1" and "0" are stored as "VAK1" and "VAK0", and "" clears the field. This field is also
  ''' written by SetValutaEll, so the last of the two calls wins. For example, SetValutaEll("1")
  ''' followed by SetVakIras("0") leaves "VAK0".
  ''' </summary>
  Public Function SetVakIras(sVakIras As String) As Boolean
    Dim sSave As String = ""
    On Error GoTo hiba
    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If

    If sVakIras <> "1" And sVakIras <> "0" And sVakIras <> "" Then
      Throw New Exception(String.Format(clsResManager.GetString(8), sVakIras))
    End If
    Select Case sVakIras
      Case "1"
        sSave = "VAK1"
      Case "0"
        sSave = "VAK0"
      Case ""
        sSave = ""
    End Select
    sVakIras = sSave
    ' The comparison is made after the mapping. Passing "1" when the field already holds "VAK1"
    ' returns True without running Check.
    If msVakValEll <> sVakIras Then
      Dim sVakSave As String
      sVakSave = msVakValEll
      msVakValEll = sVakIras
      Dim bVolt As Boolean
      bVolt = Check()
      If bVolt = False Then
        msVakValEll = sVakSave
      End If
      SetVakIras = bVolt
    Else
      Return True
    End If
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetVakIras } " & Err.Description)
  End Function

  ''' <summary>
  ''' This works like SetVakIras but stores "VALELL1" or "VALELL0" in the same msVakValEll field, so
  ''' it replaces any "VAK" value that was there.
  ''' </summary>
  Public Function SetValutaEll(sValutaEll As String) As Boolean
    Dim sSave As String = ""
    On Error GoTo hiba
    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If

    If sValutaEll <> "1" And sValutaEll <> "0" And sValutaEll <> "" Then
      Throw New Exception(String.Format(clsResManager.GetString(7), sValutaEll))
    End If
    Select Case sValutaEll
      Case "1"
        sSave = "VALELL1"
      Case "0"
        sSave = "VALELL0"
      Case ""
        sSave = ""
    End Select
    sValutaEll = sSave
    If msVakValEll <> sValutaEll Then
      Dim sValutaSave As String
      sValutaSave = msVakValEll
      msVakValEll = sValutaEll
      Dim bVolt As Boolean
      bVolt = Check()
      If bVolt = False Then
        msVakValEll = sValutaSave
      End If
      SetValutaEll = bVolt
    Else
      Return True
    End If

    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetValutaEll } " & Err.Description)

  End Function

  ''' <summary>
  ''' When sSzolgId is given, the unit of that extra service is changed instead of the base unit. If
  ''' the service is not in the collection, Exit Function returns the default False and nothing
  ''' changes.
  ''' </summary>
  Public Function SetEgyseg(sEgyseg As String, Optional sSzolgId As String = "") As Boolean
    On Error GoTo hiba

    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If

    If sSzolgId <> "" Then
      Dim Kszolg As clsIgKulonSzolg
      Kszolg = moKulonSzolgok.ExItem(sSzolgId)
      If Kszolg Is Nothing Then
        Exit Function
      End If

      If Kszolg.sEgyseg <> sEgyseg Then
        Dim sSave As String
        sSave = Kszolg.sEgyseg
        Kszolg.sEgyseg = sEgyseg
        Dim bVolt As Boolean
        ' Only this extra service is checked. Check with an id other than the base id puts
        ' msSzolgID in the group slot and this id in the service slot, and it does not rerun the
        ' base row.
        bVolt = Check(sSzolgId)
        If bVolt = False Then
          Kszolg.sEgyseg = sSave
        End If
        SetEgyseg = bVolt
      Else
        SetEgyseg = True
      End If
      Kszolg = Nothing
      Exit Function
    End If

    ' Without sSzolgId the base unit is changed, and the full Check covers the base row and all
    ' extra services.
    If msEgyseg <> sEgyseg Then
      Dim sSave As String
      sSave = msEgyseg
      msEgyseg = sEgyseg
      Dim bVolt As Boolean
      bVolt = Check()
      If bVolt = False Or sSzolgId <> "" Then
        msEgyseg = sSave
      End If
      SetEgyseg = bVolt
    Else
      SetEgyseg = True
    End If
    Exit Function

hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetEgyseg } " & Err.Description)

  End Function

  Public Function SetSzlaTel(sSzlaTel As String) As Boolean
    On Error GoTo hiba

    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If
    ' Only "1", "0" or "" are accepted; anything else throws with resource message 6.
    If sSzlaTel <> "1" And sSzlaTel <> "0" And sSzlaTel <> "" Then
      Throw New Exception(String.Format(clsResManager.GetString(6), sSzlaTel))
    End If
    If msSzlaTel <> sSzlaTel Then
      Dim sSzlaSave As String
      sSzlaSave = msSzlaTel
      msSzlaTel = sSzlaTel
      Dim bVolt As Boolean
      bVolt = Check()
      If bVolt = False Then
        msSzlaTel = sSzlaSave
      End If
      SetSzlaTel = bVolt
    Else
      Return True
    End If
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetSzlaTel } " & Err.Description)

  End Function

  Public Function SetKezbIdo(sKezbIdo As String) As Boolean
    On Error GoTo hiba
    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If

    ' Only "N", "S", "L", "P" or "" are accepted, and the comparison is case-sensitive, so "n"
    ' throws.
    If sKezbIdo <> "N" And sKezbIdo <> "S" And sKezbIdo <> "L" And sKezbIdo <> "P" And sKezbIdo <> "" Then
      Throw New Exception(String.Format(clsResManager.GetString(5), sKezbIdo))
    End If
    If msKezbIdo <> sKezbIdo Then
      Dim sKezbidoSave As String
      sKezbidoSave = msKezbIdo
      msKezbIdo = sKezbIdo
      Dim bVolt As Boolean
      bVolt = Check()
      If bVolt = False Then
        msKezbIdo = sKezbidoSave
      End If
      SetKezbIdo = bVolt
    Else
      Return True
    End If

    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetKezbIdo } " & Err.Description)
  End Function

  Public Function SetErtek(dErtek As Decimal, Optional sSzolgId As String = "") As Boolean
    Dim sErtek As String = ""
    On Error GoTo hiba
    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If
    ' A negative value is stored as "", meaning no value. For example, 1500 becomes "1500" and -1
    ' becomes "". The value is not rejected.
    If dErtek >= 0 Then
      sErtek = CStr(dErtek)
    End If

    ' The extra-service path mirrors SetEgyseg: an unknown id returns False, and a changed value
    ' is checked only against that service's row.
    If sSzolgId <> "" Then
      Dim Kszolg As clsIgKulonSzolg
      Kszolg = moKulonSzolgok.ExItem(sSzolgId)
      If Kszolg Is Nothing Then
        Exit Function
      End If

      If Kszolg.sErtek <> sErtek Then
        Dim sSave As String
        sSave = Kszolg.sErtek
        Kszolg.sErtek = sErtek
        Dim bVolt As Boolean
        bVolt = Check(sSzolgId)
        If bVolt = False Then
          Kszolg.sErtek = sSave
        End If
        SetErtek = bVolt
      Else
        SetErtek = True
      End If
      Kszolg = Nothing
      Exit Function
    End If

    If msErtek <> sErtek Then
      Dim sSave As String
      sSave = msErtek
      msErtek = sErtek
      Dim bVolt As Boolean
      bVolt = Check()
      If bVolt = False Then
        msErtek = sSave
      End If
      SetErtek = bVolt
    Else
      SetErtek = True
    End If
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetErtek } " & Err.Description)
  End Function

  ''' <summary>
  ''' Unlike SetErtek, a negative weight throws here instead of clearing the field. The weight is
  ''' stored as its CStr text.
  ''' </summary>
  Public Function SetSuly(lSuly As Decimal, Optional ByRef dAlsoHatar As Decimal = 0, Optional dFelsoHatar As Decimal = 0) As Boolean

    On Error GoTo hiba
    Dim sSuly As String = ""
    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If
    If lSuly >= 0 Then
      sSuly = CStr(lSuly)
    Else
      sSuly = ""
      Throw New Exception(clsResManager.GetString(4))
    End If
    If msSuly <> sSuly Then
      Dim sSave As String
      sSave = msSuly
      msSuly = sSuly
      Dim bVolt As Boolean
      ' dAlsoHatar is ByRef both here and in Check, so whatever Check leaves in it reaches
      ' SetSuly's caller. dFelsoHatar travels by value.
      bVolt = Check("", dAlsoHatar, dFelsoHatar)
      If bVolt = False Then
        msSuly = sSave
      End If
      SetSuly = bVolt
    Else
      SetSuly = True
    End If
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".SetSuly } " & Err.Description)
  End Function

  ''' <summary>
  ''' Extra services are keyed by KulonSzolg.sKSzolgId. An id that is already present returns True,
  ''' and the stored object is not replaced. A new one is added, only that service is checked, and
  ''' it is removed again if the check fails.
  ''' </summary>
  Public Function AddKulonszolg(oKSzolg As clsIgKulonSzolg) As Boolean

    If msSzolgID = "" Then
      Throw New Exception(clsResManager.GetString(3))
    End If

    Dim oKulSzolg As clsIgKulonSzolg = Nothing
    ' These lookups run before On Error GoTo, so an error here is raised unchanged, without the
    ' method-name prefix.
    If moKulonSzolgok.Eleme(oKSzolg.KulonSzolg.sKSzolgId) Then
      oKulSzolg = moKulonSzolgok.Item(oKSzolg.KulonSzolg.sKSzolgId)
    End If
    On Error GoTo hiba
    If oKulSzolg Is Nothing Then
      moKulonSzolgok.Add(oKSzolg, oKSzolg.KulonSzolg.sKSzolgId)
      If Not Check(oKSzolg.KulonSzolg.sKSzolgId) Then
        moKulonSzolgok.Remove(oKSzolg.KulonSzolg.sKSzolgId)
        AddKulonszolg = False
      Else
        AddKulonszolg = True
      End If
    Else
      AddKulonszolg = True
    End If
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".AddKulonszolg } " & Err.Description)
  End Function

  Public Sub DelKulonszolg(sKSzolgId As String)
    ' Resume Next lets a missing key leave KSzolg as Nothing, so deleting an unknown id does
    ' nothing.
    On Error Resume Next
    Dim KSzolg As clsIgKulonSzolg
    KSzolg = moKulonSzolgok.Item(sKSzolgId)
    On Error GoTo hiba
    If KSzolg Is Nothing Then
    Else
      moKulonSzolgok.Remove(sKSzolgId)
    End If
    Exit Sub
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".DelKulonSzolg } " & Err.Description)
  End Sub

  ''' <summary>
  ''' This fills the tree's positional input in this order: group, service, relation, country,
  ''' discount, shipping mode, the VAK/VALELL slot, phone flag, delivery time, unit, delivery mode,
  ''' extra handling and the BPUT0T1 field. Value, weight and payment mode go into the keyed
  ''' dictionary. Dictionary.Add throws on a repeated key, so callers must pass fresh collections
  ''' for every call.
  ''' </summary>
  Private Sub SetFaInput(ByRef colFaInput1 As List(Of String), ByRef colFaInput2 As Dictionary(Of String, String), vsSzolgCsop As String, Optional vsSzolgId As String = "")
    colFaInput1.Add(vsSzolgCsop)
    If vsSzolgId <> "" Then
      colFaInput1.Add(vsSzolgId)
    Else
      ' For the base row, Check passes "X" as the group and msSzolgID as the service. For an extra
      ' service it passes msSzolgID as the group and the extra id as the service.
      colFaInput1.Add(msSzolgID)
    End If
    colFaInput1.Add(msRelacio)
    colFaInput1.Add(msOrszag)
    colFaInput1.Add(msKedvezm)
    colFaInput1.Add(msSzallmod)
    ' The base check always gets VAK0 here. An extra service's check gets msVakValEll, as in
    ' KulonSzolgEllenorzes.
    If vsSzolgId <> "" Then
      colFaInput1.Add(msVakValEll)
    Else
      colFaInput1.Add("VAK0")
    End If
    colFaInput1.Add(msSzlaTel)
    colFaInput1.Add(msKezbIdo)
    If vsSzolgId <> "" Then
      Dim oKSz As clsIgKulonSzolg = moKulonSzolgok.ExItem(vsSzolgId)
      If oKSz IsNot Nothing Then
        colFaInput1.Add(oKSz.sEgyseg)
        colFaInput2.Add("msErtek", oKSz.sErtek)
      End If
      oKSz = Nothing
    Else
      colFaInput1.Add(msEgyseg)
      colFaInput2.Add("msErtek", msErtek)
    End If
    colFaInput1.Add(msKezbesitesMod)
    colFaInput1.Add(msExtraKezeles)
    colFaInput1.Add(msBPUT0T1)

    colFaInput2.Add("msSuly", msSuly)
    colFaInput2.Add("msFizetesiMod", msFizetesiMod)
  End Sub

  ''' <summary>
  ''' Each extra service in the collection, or only the one named by vsSzolgId, is checked with its
  ''' own unit and value in a row that has the base id in slot 0 and its own id in slot 1. The
  ''' results are ANDed together. vcolMatch is handed to the tree so that matches can be collected.
  ''' </summary>
  Private Function KulonSzolgEllenorzes(Optional ByRef vbMind As Boolean = False, Optional ByRef vcolMatch As List(Of clsSzolgFeltetel) = Nothing, Optional ByVal vsSzolgId As String = "") As Boolean
    KulonSzolgEllenorzes = True
    Dim oKuls As clsIgKulonSzolg
    Dim oInput1 As List(Of String)
    Dim oInput2 As Dictionary(Of String, String)

    For Each oKuls In moKulonSzolgok.Values
      If vsSzolgId = "" Or vsSzolgId = oKuls.KulonSzolg.sKSzolgId Then
        ' This test runs at the top of the next pass. With vbMind False, the loop therefore stops
        ' after the first failing service has been checked. With vbMind True every service runs,
        ' so matches from all of them reach vcolMatch.
        If KulonSzolgEllenorzes = False And vbMind = False Then Exit For
        oInput1 = Nothing
        oInput2 = Nothing
        Dim bRes As Boolean
        oInput1 = New List(Of String)
        oInput2 = New Dictionary(Of String, String)
        oInput1.Add(msSzolgID)                    ' 0
        oInput1.Add(oKuls.KulonSzolg.sKSzolgId)   ' 1
        oInput1.Add(msRelacio)
        oInput1.Add(msOrszag)
        oInput1.Add(msKedvezm)
        oInput1.Add(msSzallmod)
        oInput1.Add(msVakValEll)
        oInput1.Add(msSzlaTel)
        oInput1.Add(msKezbIdo)
        oInput1.Add(oKuls.sEgyseg)
        oInput1.Add(msKezbesitesMod)
        oInput1.Add(msExtraKezeles)
        oInput1.Add(msBPUT0T1)

        oInput2.Add("msErtek", oKuls.sErtek)
        oInput2.Add("msSuly", msSuly)
        oInput2.Add("msFizetesiMod", msFizetesiMod)
        ' The two bounds are passed as literal zeros, so no limit found for an extra service
        ' reaches Check's caller.
        bRes = clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, vbMind, vcolMatch, 0, 0)
        KulonSzolgEllenorzes = KulonSzolgEllenorzes And bRes
      End If
    Next
    oInput1 = Nothing
    oInput2 = Nothing
  End Function

  ''' <summary>
  ''' There are three modes. With a blank sSzolgId, the base row is checked and then every extra
  ''' service, the latter only if the base passed. With the base id, only the base row is checked.
  ''' With any other id, only that extra service's row is checked. An empty base id returns False
  ''' instead of raising.
  ''' </summary>
  Public Function Check(Optional sSzolgId As String = "", Optional ByRef dAlsoHatar As Decimal = 0, Optional dFelsoHatar As Decimal = 0) As Boolean
    On Error GoTo hiba
    If msSzolgID = "" Then
      Return False
    End If

    Dim oInput1 As New List(Of String)    ' Az első fához elég
    Dim oInput2 As New Dictionary(Of String, String)
    Dim bRes As Boolean = True
    ' Trim makes an id of spaces count as blank here, but the later comparison with msSzolgID uses
    ' the untrimmed text.
    If Trim(sSzolgId) = "" Then
      SetFaInput(oInput1, oInput2, "X")
      ' MINDET ELLENŐRZI
      bRes = clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, False, Nothing, dAlsoHatar, dFelsoHatar)
      If bRes = True Then
        bRes = KulonSzolgEllenorzes(False, Nothing)
      End If
      Return bRes
    End If
    If sSzolgId = msSzolgID Then
      ' Ez csak az alapszolgáltatáson áll
      SetFaInput(oInput1, oInput2, "X")
      bRes = clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, False, Nothing, dAlsoHatar, dFelsoHatar)
      Return bRes
    End If
    ' A következő az flinkben még eléri az alsó szolgáltatás szinjét. 
    SetFaInput(oInput1, oInput2, msSzolgID, sSzolgId)
    bRes = clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, False, Nothing, dAlsoHatar, dFelsoHatar)

    Return bRes
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Check } " & Err.Description)
  End Function
  '
  '   Visszadoja az ertelmezett linket 1 vagy 0-t.
  '
  Public Function ErtelmezettVakiras() As String
    ' This returns "" when the current VAK/VALELL value, or "VAK0" when the field is empty, passes
    ' the base and extra checks. Otherwise it tries "VAK1" and returns "1" if that passes or "0"
    ' if it does not. When the value was already "VAK1" and failed, it returns "0" without
    ' retrying. SetFaInput always sends "VAK0" for the base row, so the trial value only changes
    ' the extra-service rows.
    On Error GoTo hiba
    Dim bRes1, bRes0 As Boolean
    Dim sVak As String
    Dim sVolt As String
    Dim oInput1 As List(Of String) = Nothing
    Dim oInput2 As Dictionary(Of String, String) = Nothing
    sVolt = msVakValEll
    If msVakValEll = "" Then msVakValEll = "VAK0"
    oInput1 = New List(Of String)
    oInput2 = New Dictionary(Of String, String)
    SetFaInput(oInput1, oInput2, "X")
    bRes1 = clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, False, Nothing, 0, 0)
    If bRes1 Then
      bRes1 = KulonSzolgEllenorzes(False, Nothing)
    End If
    If bRes1 Then
      sVak = ""
    ElseIf sVolt <> "VAK1" Then
      msVakValEll = "VAK1"
      oInput1 = New List(Of String)
      oInput2 = New Dictionary(Of String, String)
      SetFaInput(oInput1, oInput2, "X")
      bRes0 = clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, False, Nothing, 0, 0)
      If bRes0 Then
        bRes0 = KulonSzolgEllenorzes(False, Nothing)
      End If
      oInput1 = Nothing
      oInput2 = Nothing
      If bRes0 Then
        sVak = "1"
      Else
        sVak = "0"
      End If
    Else
      sVak = "0"
    End If
    ' The caller's value is put back, so this query leaves the field as it found it on the normal
    ' path.
    msVakValEll = sVolt
    ErtelmezettVakiras = sVak
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".ErtelmezettVakiras } " & Err.Description)

  End Function

  ' vagy üres, vagy a pontos reláció, vagy M
  Public Function ErtelmezettRelaciok() As String
    On Error GoTo hiba
    Dim oInput1 As List(Of String) = Nothing
    Dim oInput2 As Dictionary(Of String, String) = Nothing
    Dim oMatch As List(Of clsSzolgFeltetel) = Nothing
    Dim oSzolgFelt As clsSzolgFeltetel
    Dim sRet As String
    Dim bFirst As Boolean

    sRet = ""
    oInput1 = New List(Of String)
    oInput2 = New Dictionary(Of String, String)
    SetFaInput(oInput1, oInput2, "X")
    oMatch = New List(Of clsSzolgFeltetel)
    ' The results of both calls are ignored; only the matches collected into oMatch are used.
    ' KulonSzolgEllenorzes appends the extra services' matches to the same list.
    clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, True, oMatch, 0, 0)
    KulonSzolgEllenorzes(True, oMatch)
    bFirst = True
    ' If the matches carry relations B, B, the result is "B". If they carry B then K, the result
    ' is "M". With no matches the result stays "".
    For Each oSzolgFelt In oMatch
      If bFirst Then
        sRet = oSzolgFelt.sRelacio
        bFirst = False
      Else
        If oSzolgFelt.sRelacio <> sRet Then
          sRet = "M"
          Exit For
        End If
      End If
    Next
    ErtelmezettRelaciok = sRet
    oMatch = Nothing
    oInput1 = Nothing
    oInput2 = Nothing
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".ErtelmezettRelaciok } " & Err.Description)


  End Function

  Public Function ErtelmezettValutanem(Optional sSzolgId As String = "") As List(Of sclsValuta)
    On Error GoTo hiba
    Dim oValuta As sclsValuta
    Dim oMatch As List(Of clsSzolgFeltetel) = Nothing
    Dim oFeltetel As clsSzolgFeltetel     ' Match elem
    Dim oInput1 As List(Of String) = Nothing
    Dim oInput2 As Dictionary(Of String, String) = Nothing
    Dim listValutanem = New List(Of sclsValuta)

    ' FAINPUT
    oInput1 = New List(Of String)
    oInput2 = New Dictionary(Of String, String)
    SetFaInput(oInput1, oInput2, "X")  ' Minden pontos..
    oMatch = New List(Of clsSzolgFeltetel)
    ' With the id of another service the base tree is skipped, and the call below collects only
    ' the matches of that extra service.
    If sSzolgId = "" Or msSzolgID = sSzolgId Then
      clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, True, oMatch, 0, 0)
    End If
    KulonSzolgEllenorzes(True, oMatch, sSzolgId)

    If oMatch.Count > 0 Then
      For Each oFeltetel In oMatch
        ' Errors from the lookup and from Retrieve do not stop the loop, and Err.Clear resets any
        ' error that Resume Next passed over.
        On Error Resume Next
        ' A currency not yet in the list is loaded: the match's unit is used as a currency id and
        ' loaded with Retrieve. A match without a unit names no currency and is skipped.
        oValuta = ValutaKeres(listValutanem, oFeltetel.sEgyseg)
        ' Each match's sEgyseg is treated as a currency id. A currency id already in the list is
        ' skipped, so each currency appears once. A failed Retrieve with an empty unit is dropped
        ' silently.
        If oValuta Is Nothing Then
          oValuta = New sclsValuta
          oValuta.sValutanemId = oFeltetel.sEgyseg
          If oValuta.Retrieve(True) Then
            listValutanem.Add(oValuta)
          ElseIf oFeltetel.sEgyseg <> "" Then
            On Error GoTo hiba
            ' On Error GoTo hiba is set first so that this error goes to the handler, which raises
            ' it again with the method-name prefix.
            Err.Raise(-2147191277, , " A szolgfeltétel törzsadat nem konzisztens a valutanem törzsadattal")
          End If
          Err.Clear()
        End If
        oValuta = Nothing
        On Error GoTo hiba
      Next
    End If
    oMatch = Nothing
    oInput1 = Nothing
    oInput2 = Nothing
    ErtelmezettValutanem = listValutanem
    listValutanem = Nothing
    oInput1 = Nothing
    oInput2 = Nothing
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".ErtelmezettValutanem } " & Err.Description)

  End Function

  ''' <summary>
  ''' This is a linear search by sValutanemId. It returns Nothing when the id is absent, which is
  ''' the signal for the caller to load the currency.
  ''' </summary>
  Private Function ValutaKeres(listValutanem As List(Of sclsValuta), sValutanemId As String) As sclsValuta
    For Each oVal As sclsValuta In listValutanem
      If oVal.sValutanemId = sValutanemId Then Return oVal
    Next
    Return Nothing
  End Function
  '
  '   Használatkor figyelemmel kell lenni a Deklarációtól való eltérésekre!!
  '
  ' mindkettő az alapszolgáltatáson
  Public Function MinSuly() As Integer
    ' The matches are grouped by "#" & sSzolg & sSzolgCsopKod, and each group keeps the smallest
    ' dAlsoSulyhat, starting from 999999999. The result is the largest of these group minima,
    ' converted to Integer. For example, groups with minima 2 and 5 give 5, and no matches give 0.
    On Error GoTo hiba
    Dim oSzlaFelt As clsSzolgFeltetel
    MinSuly = 0
    Dim oInput1 As List(Of String) = Nothing
    Dim oInput2 As Dictionary(Of String, String) = Nothing
    Dim ominsuly As Dictionary(Of String, Decimal)
    Dim oMinsly As Object
    Dim oMatch As List(Of clsSzolgFeltetel)
    oInput1 = New List(Of String)
    oInput2 = New Dictionary(Of String, String)
    SetFaInput(oInput1, oInput2, "X")
    oMatch = New List(Of clsSzolgFeltetel)
    '   MINDET ELLENŐRZI
    clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, True, oMatch, 0, 0)
    KulonSzolgEllenorzes(True, oMatch)
    ominsuly = New Dictionary(Of String, Decimal)
    '09,003C kérdés
    For Each oSzlaFelt In oMatch
      If Not ominsuly.ContainsKey(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod)) Then
        ominsuly.Add(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod), 999999999)
      End If
      ' Dictionary values cannot be assigned through Item in this loop, so the lower limit
      ' replaces the entry by Remove followed by Add.
      If ominsuly.Item(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod)) > oSzlaFelt.dAlsoSulyhat Then
        ominsuly.Remove(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod))
        ominsuly.Add(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod), oSzlaFelt.dAlsoSulyhat)
      End If
    Next
    If ominsuly.Count = 0 Then
      MinSuly = 0
    Else
      MinSuly = Convert.ToInt32(ominsuly.Values(0))
      For Each oMinsly In ominsuly.Values
        ' A group minimum of 0 is replaced by the next one read, so zeros count only when every
        ' group minimum is 0.
        If MinSuly = 0 Or MinSuly < oMinsly Then
          MinSuly = oMinsly
        End If
      Next
    End If
    ominsuly = Nothing
    oInput1 = Nothing
    oInput2 = Nothing
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".MinSuly } " & Err.Description)
  End Function

  ''' <summary>
  ''' Each group keeps the largest dFelsoSulyhat, starting from 0. The result is the smallest
  ''' positive of these group maxima. For example, groups with maxima 10, 30 and 0 give 10, and all
  ''' zeros give 0.
  ''' </summary>
  Public Function MaxSuly() As Integer
    On Error GoTo hiba
    Dim oSzlaFelt As clsSzolgFeltetel
    Dim oMinsly As Object
    MaxSuly = 0
    Dim oInput1 As List(Of String) = Nothing
    Dim oInput2 As Dictionary(Of String, String) = Nothing
    Dim omaxsuly As Dictionary(Of String, Decimal)
    Dim oMatch As List(Of clsSzolgFeltetel)
    oInput1 = New List(Of String)
    oInput2 = New Dictionary(Of String, String)
    SetFaInput(oInput1, oInput2, "X")
    oMatch = New List(Of clsSzolgFeltetel)
    ' MINDET ELLENŐRZI
    clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, True, oMatch, 0, 0)
    KulonSzolgEllenorzes(True, oMatch)

    omaxsuly = New Dictionary(Of String, Decimal)

    For Each oSzlaFelt In oMatch
      If Not omaxsuly.ContainsKey(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod)) Then
        omaxsuly.Add(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod), 0)
      End If
      If omaxsuly.Item(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod)) < oSzlaFelt.dFelsoSulyhat Then
        omaxsuly.Remove(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod))
        omaxsuly.Add(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod), oSzlaFelt.dFelsoSulyhat)
      End If
    Next
    If omaxsuly.Count = 0 Then
      MaxSuly = 0
    Else
      MaxSuly = 0
      For Each oMinsly In omaxsuly.Values
        ' Groups with an upper limit of 0 are skipped here, so they never narrow the result.
        If (MaxSuly = 0 Or MaxSuly > oMinsly) And oMinsly > 0 Then
          MaxSuly = oMinsly
        End If
      Next
    End If
    omaxsuly = Nothing
    oInput1 = Nothing
    oInput2 = Nothing
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".MaxSuly } " & Err.Description)

  End Function
  '  Törlendő Alapszolgáltatásra
  '
  '   A lista tartalmazza az alsó szintű  elemek értékét még,
  '
  Public Function MinErtek(Optional sSzolgId As String = "") As Decimal
    ' This follows the MinSuly rule on dAlsoErtekhat and returns a Decimal. It uses the same
    ' sSzolgId filter as ErtelmezettValutanem: an extra-service id skips the base tree and keeps
    ' only that service's matches.
    On Error GoTo hiba
    Dim oSzlaFelt As clsSzolgFeltetel
    Dim oMinsly As Object
    Dim oMatch As List(Of clsSzolgFeltetel)

    MinErtek = 0
    Dim oInput1 As List(Of String) = Nothing
    Dim oInput2 As Dictionary(Of String, String) = Nothing
    Dim ominsuly As Dictionary(Of String, Decimal)
    oInput1 = New List(Of String)
    oInput2 = New Dictionary(Of String, String)

    SetFaInput(oInput1, oInput2, "X")
    ' MINDET ELLENŐRZI
    oMatch = New List(Of clsSzolgFeltetel)

    If sSzolgId = "" Or msSzolgID = sSzolgId Then
      clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, True, oMatch, 0, 0)
    End If
    KulonSzolgEllenorzes(True, oMatch, sSzolgId)

    ominsuly = New Dictionary(Of String, Decimal)
    '09,003C kérdés
    For Each oSzlaFelt In oMatch
      If Not ominsuly.ContainsKey(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod)) Then
        ' The Decimal starting value is larger than any lower limit expected in the matches, so
        ' the first real limit of a group always replaces it.
        ominsuly.Add(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod), 9999999999D)
      End If
      If ominsuly.Item(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod)) > oSzlaFelt.dAlsoErtekhat Then
        ominsuly.Remove(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod))
        ominsuly.Add(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod), oSzlaFelt.dAlsoErtekhat)
      End If
    Next
    If ominsuly.Count = 0 Then
      MinErtek = 0
    Else
      MinErtek = Convert.ToDecimal(ominsuly.Values(0))
      For Each oMinsly In ominsuly.Values
        If MinErtek = 0 Or MinErtek < oMinsly Then
          MinErtek = oMinsly
        End If
      Next
    End If
    ominsuly = Nothing
    oInput1 = Nothing
    oInput2 = Nothing

    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".MinErtek } " & Err.Description)
  End Function

  Public Function MaxErtek(Optional sSzolgId As String = "") As Decimal
    ' Same rule as MaxSuly, applied to value limits, with the sSzolgId filter of MinErtek.
    On Error GoTo hiba
    Dim oSzlaFelt As clsSzolgFeltetel
    Dim oMinsly As Object
    Dim oMatch As List(Of clsSzolgFeltetel)
    MaxErtek = 0
    Dim oInput1 As List(Of String) = Nothing
    Dim oInput2 As Dictionary(Of String, String) = Nothing
    Dim omaxsuly As Dictionary(Of String, Decimal)
    oInput1 = New List(Of String)
    oInput2 = New Dictionary(Of String, String)

    SetFaInput(oInput1, oInput2, "X")
    oMatch = New List(Of clsSzolgFeltetel)
    ' MINDET ELLENŐRZI
    If sSzolgId = "" Or msSzolgID = sSzolgId Then
      clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, True, oMatch, 0, 0)
    End If
    KulonSzolgEllenorzes(True, oMatch, sSzolgId)

    omaxsuly = New Dictionary(Of String, Decimal)

    For Each oSzlaFelt In oMatch
      If Not omaxsuly.ContainsKey(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod)) Then
        omaxsuly.Add(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod), 0)
      End If
      If omaxsuly.Item(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod)) < oSzlaFelt.dFelsoErtekhat Then
        omaxsuly.Remove(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod))
        omaxsuly.Add(Trim("#" & oSzlaFelt.sSzolg & oSzlaFelt.sSzolgCsopKod), oSzlaFelt.dFelsoErtekhat)
      End If
    Next
    If omaxsuly.Count = 0 Then
      MaxErtek = 0
    Else
      MaxErtek = Convert.ToDecimal(omaxsuly.Values(0))
      For Each oMinsly In omaxsuly.Values
        If (MaxErtek = 0 Or MaxErtek > oMinsly) And oMinsly > 0 Then
          MaxErtek = oMinsly
        End If
      Next
    End If
    omaxsuly = Nothing
    oInput1 = Nothing
    oInput2 = Nothing
    Exit Function
hiba:
    Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".MaxErtek } " & Err.Description)
  End Function

  ''' <summary>
  ''' Setting sSuly writes the field directly, skipping both the negative test of SetSuly and Check.
  ''' </summary>
  Public Property sSuly() As String
    Get
      sSuly = msSuly
    End Get
    Set(ByVal value As String)
      msSuly = value
    End Set
  End Property

  ''' <summary>
  ''' Every exception is caught and dropped, including the missing base id, so the caller only sees
  ''' the default False. There is no format test on the payment mode.
  ''' </summary>
  Public Function SetFizetesiMod(sFizetesiMod As String) As Boolean

    Try
      If msSzolgID = "" Then
        Throw New Exception(clsResManager.GetString(3))
      End If
      If msFizetesiMod <> sFizetesiMod Then
        Dim sSave As String
        sSave = msFizetesiMod
        msFizetesiMod = sFizetesiMod
        Dim bVolt As Boolean
        bVolt = Check()
        If bVolt = False Then
          msFizetesiMod = sSave
        End If
        SetFizetesiMod = bVolt
      Else
        SetFizetesiMod = True
      End If
    Catch ex As Exception

    End Try
  End Function

  ''' <summary>
  ''' This follows the same swallow-and-return-False pattern as SetFizetesiMod, for the delivery
  ''' mode.
  ''' </summary>
  Public Function SetKezbesitesiMod(sKezbesitesMod As String) As Boolean

    Try
      If msSzolgID = "" Then
        Throw New Exception(clsResManager.GetString(3))
      End If
      If msKezbesitesMod <> sKezbesitesMod Then
        Dim sSave As String
        sSave = msKezbesitesMod
        msKezbesitesMod = sKezbesitesMod
        Dim bVolt As Boolean
        bVolt = Check()
        If bVolt = False Then
          msKezbesitesMod = sSave
        End If
        SetKezbesitesiMod = bVolt
      Else
        SetKezbesitesiMod = True
      End If
    Catch ex As Exception

    End Try

  End Function

  ''' <summary>
  ''' This follows the same pattern, for the extra-handling field.
  ''' </summary>
  Public Function SetExtraKezeles(sExtraKezeles As String) As Boolean

    Try
      If msSzolgID = "" Then
        Throw New Exception(clsResManager.GetString(3))
      End If

      If msExtraKezeles <> sExtraKezeles Then
        Dim sSave As String
        sSave = msExtraKezeles
        msExtraKezeles = sExtraKezeles
        Dim bVolt As Boolean
        bVolt = Check()
        If bVolt = False Then
          msExtraKezeles = sSave
        End If
        SetExtraKezeles = bVolt
      Else
        SetExtraKezeles = True
      End If
    Catch ex As Exception

    End Try

  End Function

  ''' <summary>
  ''' This follows the same pattern, for the BPUT0T1 field, which SetFaInput sends as the last
  ''' positional input.
  ''' </summary>
  Public Function SetBPUT0T1(sBPUT0T1 As String) As Boolean

    Try
      If msSzolgID = "" Then
        Throw New Exception(clsResManager.GetString(3))
      End If

      If msBPUT0T1 <> sBPUT0T1 Then
        Dim sSave As String
        sSave = msBPUT0T1
        msBPUT0T1 = sBPUT0T1
        Dim bVolt As Boolean
        bVolt = Check()
        If bVolt = False Then
          msBPUT0T1 = sSave
        End If
        SetBPUT0T1 = bVolt
      Else
        SetBPUT0T1 = True
      End If
    Catch ex As Exception

    End Try

  End Function

  ''' <summary>
  ''' All matches of the base row and the extra services are collected. Base-service rows with
  ''' relation "K" feed one country set, and the extra-service rows, service by service, are
  ''' combined with it through clsHalmaz.Metszet. The resulting ids are turned into sclsOrszag
  ''' objects. With no matches at all, the function result is never set and Nothing is returned.
  ''' </summary>
  Public Function ErtelmezettOrszagok() As List(Of sclsOrszag)
    Dim oColOrsz As CommonLib.clsHalmaz
    Dim oColOrszInput As CommonLib.clsHalmaz
    Dim o As Object
    On Error GoTo hiba

    ' Milyen országokra van mindig módosító feltétel?
    Dim oInput1 As List(Of String) = Nothing
    Dim oInput2 As Dictionary(Of String, String) = Nothing

    Dim fi As sclsOrszag
    Dim colMod As List(Of clsSzolgFeltetel)
    Dim eredmeny As List(Of sclsOrszag)
    oInput1 = New List(Of String)
    oInput2 = New Dictionary(Of String, String)
    SetFaInput(oInput1, oInput2, "X")
    colMod = New List(Of clsSzolgFeltetel)
    clsPBFGlobal.gsoSzolgFeltetelFa.Check(oInput1, oInput2, True, colMod, 0, 0)
    ' Kérdés, hogy itt is kell-e
    KulonSzolgEllenorzes(True, colMod)
    If colMod.Count > 0 Then
      Dim tmp As String = ""
      Dim msValasz As String
      oColOrsz = New CommonLib.clsHalmaz
      oColOrszInput = New CommonLib.clsHalmaz
      oColOrsz.Ismetleses = False
      oColOrszInput.Ismetleses = False
      msValasz = ""
      ' Every known country id is joined with commas, and the trailing comma is cut off. This list
      ' stands for "all countries" when a row has relation "K" and no country.
      For Each fi In clsPOBGlobal.gsocolOrszag.Values()
        msValasz = msValasz & fi.sOrszId & ","
      Next
      msValasz = Left(msValasz, Len(msValasz) - 1)

      For Each oRelFeltetel As clsSzolgFeltetel In colMod
        ' Base-service rows only add to oColOrsz. Rows with a relation other than "K" add nothing.
        If clsPBFGlobal.gIsAlapszolg(oRelFeltetel.sSzolg) Then
          If oRelFeltetel.sRelacio = "K" Then
            If oRelFeltetel.sOrszag = "" Then
              oColOrsz.HozzaAdStr(msValasz)
            Else
              oColOrsz.HozzaAdStr(oRelFeltetel.sOrszag)
            End If
          End If
        Else
          ' Extra-service rows are handled in runs of the same sSzolg. When a new sSzolg starts,
          ' the previous run's set is combined into oColOrsz through Metszet and then emptied
          ' through ErtekStr. An empty result ends the loop early.
          If tmp <> "" And oRelFeltetel.sSzolg <> tmp Then
            oColOrsz = oColOrsz.Metszet(oColOrszInput)
            If oColOrsz.Ures_e Then
              Exit For
            End If
            oColOrszInput.ErtekStr = ""
          End If
          If oRelFeltetel.sRelacio = "K" Then
            If oRelFeltetel.sOrszag = "" Then
              oColOrszInput.HozzaAdStr(msValasz)
            Else
              oColOrszInput.HozzaAdStr(oRelFeltetel.sOrszag)
            End If
          End If
          tmp = oRelFeltetel.sSzolg
        End If
      Next
      ' The last run is combined only if it gathered something, so a final service whose rows have
      ' no "K" relation leaves oColOrsz as it was.
      If Not oColOrszInput.Ures_e Then
        oColOrsz = oColOrsz.Metszet(oColOrszInput)
      End If
      oColOrszInput = Nothing
      eredmeny = New List(Of sclsOrszag)

      For Each o In oColOrsz
        ' Only ids found under "#" & id in gsocolOrszag are turned into country objects; any other
        ' id is dropped.
        If POB.clsPOBGlobal.gsocolOrszag.Contains("#" & o) Then
          eredmeny.Add(POB.clsPOBGlobal.gsocolOrszag.Item("#" & o))
        End If
      Next
      oColOrsz = Nothing
      ' Check-k dolga,hogyha nincs country azaz az orsz-n függ, akkor ne ezt küldje vissza
      ' itt ha üres az sOrszag, akkor nem ellenőrzi!!
      ErtelmezettOrszagok = eredmeny
    End If
    colMod = Nothing
    oInput1 = Nothing
    oInput2 = Nothing
    Exit Function
hiba:
    ' When the failure happened while walking oColOrsz, the current id o is added to the message.
    If IsNothing(o) Then
      Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".ErtelmezettOrszagok " & Err.Description)
    Else
      Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".ErtelmezettOrszagok (ilyen azonosítójú ország nincs:" & o & ") } " & Err.Description)
    End If
  End Function
End Class
End Namespace
