' Keeps an ordered list of string elements and treats it as a set or, when Ismetleses is True, as
' a multiset that allows repeated values. Text goes in and out through one separator character,
' which is a comma by default: HozzaAdStr splits input on it and ErtekStr joins the elements with
' it. Copying, union, difference and equality all work by round-tripping through that text form.
' Insertion order is kept, so the text form and Azonos_e depend on order. The class is its own
' enumerator and keeps its cursor in iEnum, so every For Each over one instance shares that single
' position.
Namespace CommonLib

    Public Class clsHalmaz
        Implements IEnumerator, IEnumerable

        ''' <summary>
        ''' Enumeration cursor. It is -1 before the first MoveNext and afterwards the zero-based
        ''' index that Current reads.
        ''' </summary>
        Private iEnum As Long
        Private ofArray() As String
        ''' <summary>
        ''' Element storage. Every constructor creates it, so a new set starts empty rather than
        ''' Nothing.
        ''' </summary>
        Private oArray As ArrayList
        ''' <summary>
        ''' When True, HozzaAdStr adds repeated values; when False, a value already in the list is
        ''' skipped.
        ''' </summary>
        Private mbIsmetleses As Boolean
        Private msElvalaszto As Char

        Public Property Ismetleses() As Boolean
            Get
                Return mbIsmetleses
            End Get
            Set(ByVal value As Boolean)
                mbIsmetleses = value
            End Set
        End Property

        Public Property ELVALASZTO() As String
            Get
                Return CStr(msElvalaszto)
            End Get
            Set(ByVal value As String)
                ' Only the first character of the value is kept. An empty or Nothing value leaves
                ' the separator as a comma.
                msElvalaszto = CChar(Left(value, 1))
                If value = "" Then
                    msElvalaszto = ","c
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns a new empty set with the same repetition flag. It uses the default comma
        ''' separator, not this set's separator.
        ''' </summary>
        Public ReadOnly Property UresErtek() As clsHalmaz
            Get
                Return New clsHalmaz With {.Ismetleses = mbIsmetleses}
            End Get
        End Property

        ''' <summary>
        ''' Reading yields an independent copy with the same separator, flag and elements. Assigning
        ''' copies the other set's separator, flag and elements into this one, replacing its
        ''' contents.
        ''' </summary>
        Public Property Ertek() As clsHalmaz
            Get
                Dim hRet As New clsHalmaz(msElvalaszto, mbIsmetleses) With {.ErtekStr = ErtekStr}
                Return hRet
            End Get
            Set(ByVal value As clsHalmaz)
                msElvalaszto = value.msElvalaszto
                mbIsmetleses = value.mbIsmetleses
                ErtekStr = value.ErtekStr
            End Set
        End Property

        Public ReadOnly Property Szamossaga() As Integer
            Get
                Dim iRet As Integer
                If oArray Is Nothing Then
                    iRet = 0
                Else
                    iRet = oArray.Count
                End If
                Return iRet
            End Get
        End Property

        ''' <summary>
        ''' The index is 1-based, so Elem(1) is the first element. An index beyond Szamossaga
        ''' returns an empty string and sets bSikerult to False, which lets callers tell a missing
        ''' element from a stored empty one.
        ''' </summary>
        Public Function Elem(ByVal lElemIndex As Integer, Optional ByRef bSikerult As Boolean = False) As String
            Dim sRet As String
            If oArray Is Nothing Then
                bSikerult = False
                sRet = ""
            ElseIf oArray.Count < lElemIndex Then
                bSikerult = False
                sRet = ""
            Else
                bSikerult = True
                sRet = CStr(oArray(lElemIndex - 1))
            End If
            Return sRet
        End Function

        Public Sub Kiurit()
            oArray.Clear()
        End Sub

        ''' <summary>
        ''' Joins the first lElemszam elements with the separator and stops early when Elem reports
        ''' no more. For example, with elements a, b, c and a comma separator, ElsoXElem(2) gives
        ''' "a,b" and ElsoXElem(5) gives "a,b,c".
        ''' </summary>
        Public Function ElsoXElem(ByVal lElemszam As Long) As String
            Dim i As Long
            Dim sRet As String = ""
            Dim bSikerult As Boolean
            For i = 1 To lElemszam
                Dim sElem As String = Elem(CInt(i), bSikerult)
                If Not bSikerult Then
                    Exit For
                End If
                sRet = sRet & IIf(i = 1, "", msElvalaszto) & sElem
            Next
            Return sRet
        End Function

        ''' <summary>
        ''' The getter appends the separator after every element and then cuts the last character,
        ''' so a, b gives "a,b," trimmed to "a,b". The setter clears the list and reparses the text,
        ''' so duplicates in the text collapse unless Ismetleses is set.
        ''' </summary>
        Public Property ErtekStr() As String
            Get
                Dim sRet As String
                If oArray Is Nothing Then
                    sRet = ""
                Else
                    sRet = ""
                    For Each sElem As String In oArray
                        sRet = sRet & sElem & msElvalaszto
                    Next
                    If sRet <> "" Then
                        sRet = Left(sRet, sRet.Length - 1)
                    End If
                End If
                Return sRet
            End Get
            Set(ByVal value As String)
                Kiurit()
                HozzaAdStr(value)
            End Set
        End Property

        Public Sub HozzaAd(ByVal oHalmaz As clsHalmaz)
            ' The other set is joined with its own separator but split with this set's separator.
            HozzaAdStr(oHalmaz.ErtekStr)
        End Sub

        Public Sub HozzaAdStr(ByVal sItem As String)
            If Not sItem Is Nothing AndAlso sItem <> "" Then
                ' Empty pieces are kept, so "a,,b" yields a, an empty string and b.
                For Each sElem As String In sItem.Split(msElvalaszto)
                    If oArray Is Nothing Then
                        oArray = New ArrayList
                    ElseIf mbIsmetleses Then
                        oArray.Add(sElem)
                    ElseIf Not oArray.Contains(sElem) Then
                        oArray.Add(sElem)
                    End If
                Next
            End If
        End Sub

        Public Sub Elvesz(ByVal oHalmaz As clsHalmaz)
            ElveszStr(oHalmaz.ErtekStr)
        End Sub

        ''' <summary>
        ''' Removes one occurrence per listed piece, because ArrayList.Remove drops only the first
        ''' match. With repetition, removing "a" from a, a, b leaves a, b. Pieces that are not
        ''' present are ignored.
        ''' </summary>
        Public Sub ElveszStr(ByVal sItem As String)
            If Not sItem Is Nothing AndAlso sItem <> "" Then
                For Each sElem As String In sItem.Split(msElvalaszto)
                    If oArray Is Nothing Then
                        Exit For
                    End If
                    If oArray.Contains(sElem) Then
                        oArray.Remove(sElem)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns a new list, so changing it does not affect this set.
        ''' </summary>
        Public Function StringLista() As List(Of String)
            Return New List(Of String)(oArray.OfType(Of String)())
        End Function

        ''' <summary>
        ''' Compares the text forms, so order matters: a,b and b,a are not equal. Sets with
        ''' different separators also differ even when they hold the same elements.
        ''' </summary>
        Public Function Azonos_e(ByVal oHalmaz As clsHalmaz) As Boolean
            Dim bRet As Boolean
            If ErtekStr = oHalmaz.ErtekStr Then
                bRet = True
            Else
                bRet = False
            End If
            Return bRet
        End Function

        Public Function Azonos_eStr(ByVal sElemek As String) As Boolean
            Dim bRet As Boolean
            If ErtekStr = sElemek Then
                bRet = True
            Else
                bRet = False
            End If
            Return bRet
        End Function

        Public Function Eleme_e(ByVal sElem As String) As Boolean
            Dim bRet As Boolean
            If oArray Is Nothing Then
                bRet = False
            Else
                ' ArrayList.Contains relies on String.Equals, so the test is case-sensitive.
                bRet = oArray.Contains(sElem)
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' Works on a copy, so this set is unchanged. Each listed element of oHalmaz removes one
        ''' occurrence, as in ElveszStr.
        ''' </summary>
        Public Function Minusz(ByVal oHalmaz As clsHalmaz) As clsHalmaz
            Dim hRet As New clsHalmaz(msElvalaszto, mbIsmetleses) With {.ErtekStr = ErtekStr}
            hRet.ElveszStr(oHalmaz.ErtekStr)
            Return hRet
        End Function

        ''' <summary>
        ''' Matches each element of this set against a private copy of the other set and removes
        ''' every match from that copy. A repeated value is therefore kept at most as many times as
        ''' it appears in both sets; for example, a, a, b against a, c gives a. The result comes
        ''' from UresErtek, so it uses a comma separator.
        ''' </summary>
        Public Function Metszet(ByVal oMasikHalmaz As clsHalmaz) As clsHalmaz
            Dim sElem As String
            Dim hRet As clsHalmaz = UresErtek
            Dim hMasik As clsHalmaz = oMasikHalmaz.Ertek
            If Not oArray Is Nothing Then
                For Each sElem In oArray
                    If hMasik.Eleme_e(sElem) Then
                        hRet.HozzaAdStr(sElem)
                        hMasik.ElveszStr(sElem)
                    End If
                Next
            End If
            Return hRet
        End Function

        ''' <summary>
        ''' Starts from a copy of this set and then appends the other set's elements. For example,
        ''' a, b with b, c gives a, b, c, or a, b, b, c when Ismetleses is True.
        ''' </summary>
        Public Function Unio(ByVal oMasikHalmaz As clsHalmaz) As clsHalmaz
            Dim hRet As New clsHalmaz(msElvalaszto, mbIsmetleses) With {.ErtekStr = ErtekStr}
            hRet.HozzaAdStr(oMasikHalmaz.ErtekStr)
            Return hRet
        End Function

        Public Function UnioStr(ByVal sElemek As String) As clsHalmaz
            Dim hRet As clsHalmaz
            ' The text is parsed with this set's separator and flag before the union.
            Dim hMasik As New clsHalmaz(msElvalaszto, mbIsmetleses)
            hMasik.ErtekStr = sElemek
            hRet = Unio(hMasik)
            Return hRet
        End Function

        Public Function Ures_e() As Boolean
            Dim bRet As Boolean
            If oArray Is Nothing Then
                bRet = True
            ElseIf Szamossaga = 0 Then
                bRet = True
            Else
                bRet = False
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' Returns StrComp's -1, 0 or 1 under CompareMethod.Text, which ignores case. For example,
        ''' "abc" against "ABD" gives -1.
        ''' </summary>
        Public Function Kisebb2(ByVal s1 As String, ByVal s2 As String, Optional ByVal vParam As Object = Nothing) As Short
            Dim iRet As Short = CShort(StrComp(s1, s2, CompareMethod.Text))
            Return iRet
        End Function

        ''' <summary>
        ''' Returns this instance after rewinding the shared cursor. Starting a new For Each
        ''' therefore restarts any enumeration already in progress on the same set.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Reset()
            Dim oRet As IEnumerator = Me
            Return oRet
        End Function

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                ' Valid only after MoveNext has returned True. At the initial -1 the ArrayList
                ' indexer throws.
                Dim oRet As Object = oArray(CInt(iEnum))
                Return oRet
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Dim bRet As Boolean
            If oArray Is Nothing Then
                bRet = False
            Else
                iEnum = iEnum + 1
                ' Becomes False once the cursor passes the last index. For example, with two
                ' elements the third call moves iEnum to 2 and returns False.
                If oArray.Count - 1 < iEnum Then
                    bRet = False
                Else
                    bRet = True
                End If
            End If
            Return bRet
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            iEnum = -1
        End Sub

        ''' <summary>
        ''' Creates an empty set with a comma separator and repetition off.
        ''' </summary>
        Public Sub New()
            msElvalaszto = ","c
            oArray = New ArrayList
        End Sub

        Public Sub New(ByVal sElvalszto As Char, ByVal bIsmetleses As Boolean)
            msElvalaszto = sElvalszto
            mbIsmetleses = bIsmetleses
            oArray = New ArrayList
        End Sub

        ''' <summary>
        ''' Parses the text with a comma separator and repetition off.
        ''' </summary>
        Public Sub New(ByVal vsErtekStr As String)
            msElvalaszto = ","c
            oArray = New ArrayList
            ErtekStr = vsErtekStr
        End Sub

        ''' <summary>
        ''' The separator and flag are set before ErtekStr, so the text is split and filtered with
        ''' them.
        ''' </summary>
        Public Sub New(ByVal vsErtekStr As String, ByVal sElvalszto As Char, ByVal bIsmetleses As Boolean)
            msElvalaszto = sElvalszto
            mbIsmetleses = bIsmetleses
            oArray = New ArrayList
            ErtekStr = vsErtekStr
        End Sub

    End Class

End Namespace
