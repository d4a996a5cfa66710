' Holds clsIgKulonSzolg items in a case-sensitive String-keyed Dictionary and adds two lookups
' beyond Eleme: ElemeBarmely checks another collection's ids against these keys, and ExItem
' fetches an item without throwing.
Namespace DralaTo
Public Class colboIgKulonszolg
	Implements System.Collections.IEnumerable

	'local variable to hold collection
    Private mcol As System.Collections.Generic.Dictionary(Of String, clsIgKulonSzolg)

	Default ReadOnly Property Item(vntIndexKey As String) As clsIgKulonSzolg
		Get
			Item = mcol.Item(vntIndexKey)
		End Get
	End Property
	Public ReadOnly Property Count() As Integer
		Get
			Count = mcol.Count
		End Get
	End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mcol.GetEnumerator
    End Function

	Public Sub New()
        'creates the collection when this class is created
        mcol = New System.Collections.Generic.Dictionary(Of String, clsIgKulonSzolg)
	End Sub
	Public Sub Add(Item As clsIgKulonSzolg, Key As String)
		mcol.Add(Key, Item)

	End Sub
	Public Sub Remove(vntIndexKey As String)
		mcol.Remove(vntIndexKey)
	End Sub
    Public Function Eleme(vsKey As String) As Boolean
        Eleme = mcol.ContainsKey(vsKey)
    End Function
    ''' <summary>
    ''' Returns True at the first item of colKSZ whose sKSzolgId is a key here, so ids A and B
    ''' against stored key B give True, while an empty colKSZ gives False; the keys colKSZ itself
    ''' uses play no part.
    ''' </summary>
    Public Function ElemeBarmely(colKSZ As colboKulonszolg) As Boolean
        Dim Result As Boolean = False

        For Each oKSZ In colKSZ.Values
            If Eleme(oKSZ.sKSzolgId) Then
                Result = True
                Exit For
            End If
        Next

        Return Result
    End Function

    Public Sub RemoveAll()
        mcol = New System.Collections.Generic.Dictionary(Of String, clsIgKulonSzolg)
    End Sub

    Public Function Values() As System.Collections.Generic.Dictionary(Of String, clsIgKulonSzolg).ValueCollection
        Values = mcol.Values
    End Function

    ''' <summary>
    ''' Gives Nothing for an unknown key, where the default Item property would throw
    ''' KeyNotFoundException.
    ''' </summary>
    Public Function ExItem(sKey As String) As clsIgKulonSzolg
        If mcol.ContainsKey(sKey) Then
            ExItem = mcol(sKey)
        Else
            ExItem = Nothing
        End If
    End Function

End Class
End Namespace
