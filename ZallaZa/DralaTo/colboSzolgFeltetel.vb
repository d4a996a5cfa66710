' Keeps clsSzolgFeltetel items in a Dictionary keyed by case-sensitive strings, with Add taking
' the item first and RemoveAll resetting it to empty.
Namespace DralaTo
Public Class colboSzolgFeltetel
	Implements System.Collections.IEnumerable

	'local variable to hold collection
    Private mcol As System.Collections.Generic.Dictionary(Of String, clsSzolgFeltetel)

	Default ReadOnly Property Item(vntIndexKey As String) As clsSzolgFeltetel
		Get
			Item = mcol.Item(vntIndexKey)
		End Get
	End Property
	Public ReadOnly Property Count() As Integer
		Get
			Count = mcol.Count
		End Get
	End Property

    ''' <summary>
    ''' Enumeration yields KeyValuePair entries with Key and Value, not clsSzolgFeltetel items.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mcol.GetEnumerator
    End Function

	Public Sub New()
        'creates the collection when this class is created
        mcol = New System.Collections.Generic.Dictionary(Of String, clsSzolgFeltetel)
	End Sub
	''' <summary>
	''' A duplicate or Nothing key throws and nothing is added.
	''' </summary>
	Public Sub Add(Item As clsSzolgFeltetel, Key As String)
		mcol.Add(Key, Item)

	End Sub
	Public Sub Remove(vntIndexKey As String)
		mcol.Remove(vntIndexKey)
	End Sub
    Public Function Eleme(vsKey As String) As Boolean
        Eleme = mcol.ContainsKey(vsKey)
    End Function

    ''' <summary>
    ''' Builds a fresh dictionary, so a Values result taken before the call still lists the old
    ''' items.
    ''' </summary>
    Public Sub RemoveAll()
        mcol = New System.Collections.Generic.Dictionary(Of String, clsSzolgFeltetel)
    End Sub

    Public Function Values() As System.Collections.Generic.Dictionary(Of String, clsSzolgFeltetel).ValueCollection
        Values = mcol.Values
    End Function

End Class
End Namespace
