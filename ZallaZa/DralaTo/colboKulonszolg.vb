' Holds clsKulonszolg items in a case-sensitive String-keyed Dictionary and offers ElemeBarmely,
' which tells whether any item of another such collection has its sKSzolgId among the keys here.
Namespace DralaTo
Public Class colboKulonszolg
	Implements System.Collections.IEnumerable

	'local variable to hold collection
    Private mcol As System.Collections.Generic.Dictionary(Of String, clsKulonszolg)

	Default ReadOnly Property Item(vntIndexKey As String) As clsKulonszolg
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
        mcol = New System.Collections.Generic.Dictionary(Of String, clsKulonszolg)
	End Sub
	''' <summary>
	''' Argument order is item then key; a duplicate key throws ArgumentException.
	''' </summary>
	Public Sub Add(Item As clsKulonszolg, Key As String)
        mcol.Add(Key, Item)
	End Sub
	Public Sub Remove(vntIndexKey As String)
		mcol.Remove(vntIndexKey)
	End Sub
    Public Function Eleme(vsKey As String) As Boolean
        Eleme = mcol.ContainsKey(vsKey)
    End Function

    ''' <summary>
    ''' Replaces the dictionary rather than clearing it, so an earlier Values result keeps the old
    ''' items.
    ''' </summary>
    Public Sub RemoveAll()
        mcol = New System.Collections.Generic.Dictionary(Of String, clsKulonszolg)
    End Sub

    Public Function Values() As System.Collections.Generic.Dictionary(Of String, clsKulonszolg).ValueCollection
        Values = mcol.Values
    End Function

    ''' <summary>
    ''' Stops at the first match; an empty colKSZ returns False and a Nothing colKSZ throws
    ''' NullReferenceException.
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
End Class
End Namespace
