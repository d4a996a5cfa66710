Option Strict Off
Option Explicit On
Imports Cimiratkitolto.Model

Namespace DralaTo
''' <summary>
''' Kulcs-érték párok bejegyzése egy dictionary fában. A dictionary kulcs a megadott kulcsváltozók ezen sorrendben vett összessége _
'''  (egyezőség vizsgálat), az érték pedig egy objektum, itt egy szolgáltatás-feltétel. _
''' Átadás: Add eljárás, paraméterek: kulcs és érték _
''' Lekérdezés: Check fv., paraméter: megadott kulcshelyettesítő értékek (ugyanannyi, mint a kulcs változók száma az Add-nál), _
'''  eredmény: a megadott kulcsvátoztó-értékekkel meghívható feltétel kulcshoz rendelt értéke. _
'''  Megjegyzés: ha több kulcs is egyezik, akkor a megjelölés szerinti sorrendben az első jó számít.
''' </summary>
''' <remarks></remarks>
Public Class clsTree

    ''' <summary>
    ''' vbObjectError is -2147221504, so this is -2147211504. Add raises it for a key of the wrong
    ''' length and for a duplicate key.
    ''' </summary>
    Private Const HIBASZAM As Decimal = vbObjectError + 10000

    ''' <summary>
    ''' This is both the key length and the tree depth. 0 means not fixed yet. The first Add or
    ''' SetMatchingAlg fixes it.
    ''' </summary>
    Private iLevel As Short

    Private oRoot As clsNewLeaf

    Private colInput As List(Of String)

    ''' <summary>
    ''' Holds one evaluation mode per key position. Match reads item level-1, so this must be set
    ''' before Check.
    ''' </summary>
    Private colMatchingAlg As List(Of String)
    'A végrendeltetési ág háyas elemének kiértékelési módját tartalmazza

    Private colInValue As Generic.Dictionary(Of String, String)

    Private colMatchingValues As List(Of clsSzolgFeltetel)

    ''' <summary>
    ''' Match and CheckL read the inputs from fields, so one Check must finish before another starts
    ''' on the same tree. voObj must contain "msErtek", "msSuly" and "msFizetesiMod", or Check
    ''' raises. With vbMind True the leaves report False, so every matching leaf is collected into
    ''' the list.
    ''' </summary>
    Public Function Check(ByRef vcolInput As List(Of String), ByRef voObj As Generic.Dictionary(Of String, String), _
                    Optional ByRef vbMind As Boolean = False, _
                 Optional ByRef vcolMatchingValues As List(Of clsSzolgFeltetel) = Nothing, _
                 Optional ByRef dAlsoHatar As Decimal = Nothing, _
                 Optional ByRef dFelsoHatar As Decimal = Nothing) _
                 As Boolean
        On Error GoTo hiba
        colInput = vcolInput
        colInValue = voObj
        If IsNothing(vcolMatchingValues) Then
            colMatchingValues = Nothing
            colMatchingValues = New List(Of clsSzolgFeltetel)
        Else
            colMatchingValues = vcolMatchingValues
        End If
        Dim CheckLRet = CheckN(oRoot, vbMind, dAlsoHatar, dFelsoHatar)
        ' colMatchingValues is kept after the call so that GetLastValue can return it.
        colInput = Nothing
        colInValue = Nothing

        Check = CheckLRet
        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Check  } " & Err.Description)
    End Function

    ''' <summary>
    ''' Fixes iLevel if nothing has fixed it yet. A list of a different length is silently dropped,
    ''' and the earlier list stays in use.
    ''' </summary>
    Public Sub SetMatchingAlg(ByRef vcolMatchingAlg As List(Of String))
        If iLevel = 0 Then
            iLevel = vcolMatchingAlg.Count
        End If
        If vcolMatchingAlg.Count = iLevel Then
            colMatchingAlg = Nothing
            colMatchingAlg = vcolMatchingAlg
        End If
        'Else eldobom, nem tudok vele mit kezdeni, már
        'ha éppen helt van szolgetc kód formátum vs kulcs kompozíció között
    End Sub

    Public Sub New()
        '0.szintű csupasz csomópont létrehozása. Tehát fa létrehozása
        oRoot = New clsNewLeaf(False)
        oRoot.iLevel = 0
        iLevel = 0 '0 -> nincs még megadva
        colInput = Nothing
        colMatchingAlg = Nothing
        colInValue = Nothing
    End Sub

    ''' <summary>
    ''' Keys share their prefixes. Example: with iLevel 3 and (A,B,C) already stored, adding (A,B,D)
    ''' finds A and B, stops at ii 2 and adds leaf D. Adding (X,Y,Z) stops at ii 0, builds inner
    ''' nodes X and Y, then adds leaf Z.
    ''' </summary>
    Public Sub Add(ByRef vcolKey As List(Of String), ByRef voVal As clsSzolgFeltetel)
        On Error GoTo hiba
        If vcolKey.Count <> iLevel And iLevel <> 0 Then
            Err.Raise(HIBASZAM, Err.Source, clsResManager.GetString(81))  'kulcs más, mint az eddigi kulcsok súlya
        End If
        If iLevel = 0 Then
            'első kulcs
            iLevel = vcolKey.Count
        End If
        Dim oLeaf_n As clsNewLeaf = oRoot
        Dim oLeaf_n_01 As clsNewLeaf = oLeaf_n
        Dim ii As Short = -1
        While Not oLeaf_n_01 Is Nothing
            ii = ii + 1
            If ii > iLevel - 1 Then 'utolsó kulcsérték
                Exit While
            End If
            oLeaf_n_01 = oLeaf_n.ChildS(vcolKey.Item(ii))
            If Not oLeaf_n_01 Is Nothing Then
                oLeaf_n = oLeaf_n_01
            End If
        End While
        'ifsel vizsgált igazatlan állapot ezt okozta:
        If ii > iLevel - 1 Then   'már utolsó elem első kulcssal, már max szintű (utolsó) csomópontnál vagyunk, ki kell lépni
            Err.Raise(HIBASZAM, Err.Source, clsResManager.GetString(82))
            'Azonos kulcsó elem már regisztrálva, olyan Check hívás, mely ezek
            'közül közül bármely egyik kulcsát adná át, jó indexet kapna, kizáró VB kiértékelés
            'miatt vátottan az első indexelt kulcshoz tartozó értéket adja vissza, mig a
            'kiírás szerinti eredményét nem lehetne figyelembe venni, ezért nem duplikálható a kulcs.
        End If
        Dim oLeaf_n_pp As clsNewLeaf
        While ii < iLevel - 1
            oLeaf_n_pp = New clsNewLeaf(False)
            oLeaf_n_pp.sValue = vcolKey.Item(ii)
            oLeaf_n_pp.iLevel = ii + 1
            oLeaf_n.Add(oLeaf_n_pp)
            oLeaf_n = oLeaf_n_pp
            ii = ii + 1
            oLeaf_n_pp = Nothing
        End While

        Dim oLeaf_l As New clsNewLeaf(True)
        oLeaf_l.sValue = vcolKey.Item(ii)
        oLeaf_l.oValue2 = voVal
        oLeaf_l.iLevel = ii + 1
        oLeaf_n.Add(oLeaf_l)
        oLeaf_l = Nothing
        'fa =nbömök elemei létrehozása megtörtént
        oLeaf_n = Nothing
        Exit Sub
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Add  } " & Err.Description)
    End Sub

    ''' <summary>
    ''' A node that fails Match cuts off its whole subtree. Without bVegig the walk stops at the
    ''' first leaf that passes, in the order colChildren.Values gives.
    ''' </summary>
    Public Function CheckN(ByRef oObj As clsNewLeaf, Optional ByRef bVegig As Boolean = False, Optional ByRef dAlsoHatar As Decimal = Nothing, Optional ByRef dFelsoHatar As Decimal = Nothing) As Boolean
        Dim bRet As Boolean
        On Error GoTo hiba
        If Not Match(oObj) Then
            CheckN = False
            Exit Function
        End If

        If oObj.IsLeaf() Then
            CheckN = CheckL(oObj, dAlsoHatar, dFelsoHatar)
            If CheckN Then colMatchingValues.Add(oObj.oValue2)
            If bVegig Then
                CheckN = False 'azért van ilyen sorrend, mert mindegyik elsőnél visszatér
            End If
            Exit Function
        End If

        Dim oLeaf_n As clsNewLeaf
        For Each oLeaf_n In oObj.colChildren.Values
            bRet = CheckN(oLeaf_n, bVegig, dAlsoHatar, dFelsoHatar)
            If bRet Then
                Exit For
            End If
        Next
        CheckN = bRet
        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".CheckN  } " & Err.Description)
    End Function

    ''' <summary>
    ''' Example for a limit pair: lower 0 and upper 5000 accept "3000" and refuse "6000". An empty
    ''' input skips that check. CDec parses with the current culture and raises on text that is not
    ''' a number.
    ''' </summary>
    Public Function CheckL(ByRef oL As clsNewLeaf, Optional ByRef dAlsoHatar As Decimal = Nothing, Optional ByRef dFelsoHatar As Decimal = Nothing) As Boolean
        On Error GoTo hiba
        Dim bRet As Boolean = True
        Dim msErtek, msSuly, msFizetesiMod As String
        Dim oSzolgFeltetel As clsSzolgFeltetel

        oSzolgFeltetel = oL.oValue2
        msErtek = colInValue.Item("msErtek")
        If msErtek <> "" Then
            bRet = bRet And (((oSzolgFeltetel.dAlsoErtekhat <> 0 And oSzolgFeltetel.dAlsoErtekhat <= CDec(msErtek)) Or oSzolgFeltetel.dAlsoErtekhat = 0) And ((oSzolgFeltetel.dFelsoErtekhat <> 0 And CDec(msErtek) <= oSzolgFeltetel.dFelsoErtekhat) Or oSzolgFeltetel.dFelsoErtekhat = 0))
            If bRet Then
                'az értékhatár az jo, nem esik negyobb ertekhatarba
                'az utolso jo ertekhatart vszen
                dAlsoHatar = oSzolgFeltetel.dAlsoErtekhat
                dFelsoHatar = oSzolgFeltetel.dFelsoErtekhat
                'clsTree.Check-re fontos visszadobni az utolso jo dAlso/Felso erteket (ha van)
            End If
        End If

        msSuly = colInValue.Item("msSuly")
        If msSuly <> "" Then
            bRet = bRet And (((oSzolgFeltetel.dAlsoSulyhat <> 0 And oSzolgFeltetel.dAlsoSulyhat <= CDec(msSuly)) Or oSzolgFeltetel.dAlsoSulyhat = 0) And ((oSzolgFeltetel.dFelsoSulyhat <> 0 And CDec(msSuly) <= oSzolgFeltetel.dFelsoSulyhat) Or oSzolgFeltetel.dFelsoSulyhat = 0))
            If bRet Then
                'az súlyhatár az jo, nem esik nagyobb súlyhatárbbba
                dAlsoHatar = oSzolgFeltetel.dAlsoSulyhat
                dFelsoHatar = oSzolgFeltetel.dFelsoSulyhat
            End If
        End If

        msFizetesiMod = colInValue.Item("msFizetesiMod")
        ' "" or "0" means no payment filter. With a filter, a condition value of "123" accepts "2"
        ' and "23".
        If msFizetesiMod <> "" And msFizetesiMod <> "0" Then
            ' This writes "" into the stored condition itself, so the check changes the condition
            ' object.
            If oSzolgFeltetel.sFizetesiMod Is Nothing Then oSzolgFeltetel.sFizetesiMod = ""
            bRet = bRet And ((oSzolgFeltetel.sFizetesiMod = "") OrElse (oSzolgFeltetel.sFizetesiMod.IndexOf(msFizetesiMod) > -1))
        End If
        oSzolgFeltetel = Nothing
        CheckL = bRet
        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".CheckL  } " & Err.Description)
    End Function

    ''' <summary>
    ''' A node at level k is compared with colInput item k-1, so colInput needs iLevel items. The
    ''' root, at level 0, always matches.
    ''' </summary>
    Private Function Match(ByRef oObj As clsNewLeaf) As Boolean
        On Error GoTo hiba
        If oObj.iLevel = 0 Then 'Root
            Return True
        End If
        Dim sValue As String
        Dim sMathcingAlg As String
        sValue = colInput.Item(oObj.iLevel - 1)
        sMathcingAlg = colMatchingAlg.Item(oObj.iLevel - 1)
        Select Case sMathcingAlg 'Itt a kiértékelési módot az egyedileg kulcsváltozoanként X feltételrendszer legutolsó rekordja listázzuk.
            Case "SZOLGCSOPORT" '1 pontos, mert valamely szülőcsoport értéke és a gyermekcsoport között, ha egyezés nincs, még hierarchikus kapcsola is lehet
                If sValue = oObj.sValue Then
                    Return True
                Else
                    Return clsPBFGlobal.gInCsoport(oObj.sValue, sValue)
                End If
            Case Else
                'Az "IGEN"-NEM" fényes, tehát a hozzávágó kulcsváltozó bármely értéke kivéve az "NEM"
                'megfelel. ( 0=nem , minden más= igen)
                'A feltételrendszerben a nem megjelölésével adndafeltétel pedig nem egyezik semmivel sem.
                'A true azazt jelenti, hogy a feladathoz rendelt kulcsváltozó értékének olyan bemenetnek
                'kell lennie, amelyet ha átvett a Tree.Check eljárás bemeneti kulcsértékként,
                'akkor abból a feladati feltételhez jut. Mindegyik ezek közül pedig jogosult az adott
                'szolgáltatáshoz: pl: sebességkorlátozatlan
                ' Van néhány kulcsváltozó, amelyek kizáró jellegüek:
                ' üvegtörékeny és tartalma törékeny a konzervanyag, de a kritériumobjektumban _
                ' csak az üvegtöréknyet adtam meg, a tartalmm feltételrendszerebeli true nem ugyanaz: ez üres, azaz igaz, _
                ' üres a kritérump, hamis a kritérumobjektum tartalma, hamis a konjunkt, hamis a diszjukt eredménye, nemejjel nála _
                ' nem is kell egyebel több diszjunkciót, konjunkciót vizsgálni, hogy eleve hamis lesz, hamis feltételrendszer-rekord és nem lesz kiértékelve, nem bővül megnevezéssel a megfelelő szolgáltatásnevek listája.
                ' Alapszolgáltatás: ha ő nem stimmel, nem fordul be a Tre-nlistázásnál, tehát nem tud a bejövő válasz kulcs értékként szerepelni, így nem is fordul elő
                ' kulcsértékként, a kimenő válasz így az szolgáltatásösszetétel-értékek kombinálása. Ő, egyedül ő nem okoz hamis diszjunkciót és nem esik ti a kizárás hibájába
                ' minden egyéb kulcsőváltozót pragmatikailag vizsgáltam felül, kevés kivétellel raednányitó jellegű, ha az én rendszeremben ezek egyikm amikor még nem teljesül az igaz értéket kapja a kritériumobjektumban (mely csak igaz értéreket tartalmaz)

                If (sValue = "") Or (oObj.sValue = "") Or sValue = oObj.sValue Then
                    Return True
                End If


        End Select
        Return False
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".Match  } " & Err.Description)
    End Function

    ''' <summary>
    ''' Returns the list used by the last Check, which is the caller's own list if one was passed.
    ''' Returns Nothing before any Check.
    ''' </summary>
    Public Function GetLastValue() As List(Of clsSzolgFeltetel)
        On Error GoTo hiba
        GetLastValue = colMatchingValues
        Exit Function
hiba:
        Err.Raise(Err.Number, Err.Source, TypeName(Me) & ".GetLastValue  } " & Err.Description)
    End Function

End Class
End Namespace
