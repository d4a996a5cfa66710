' Wraps a string-keyed Dictionary of sclsBase records as an enumerable collection with lookup,
' add, remove and sorted-copy helpers, and backs each shared cache in clsPOBGlobal.
Option Explicit On

Namespace POB
Public Class colBase
    Implements IEnumerable

    Friend mCol As Dictionary(Of String, sclsBase)

    Public ReadOnly Property Count() As Integer
        Get
            Return mCol.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal sKey As String) As sclsBase
        Get
            ' A missing key throws KeyNotFoundException, so callers check Contains first.
            Return mCol.Item(sKey)
        End Get
    End Property

    Public Sub Clear()
        ' Swaps in a new dictionary; a collection taken earlier from Values keeps the old entries.
        mCol = New Dictionary(Of String, sclsBase)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Yields KeyValuePair(Of String, sclsBase) items, not bare records.
        GetEnumerator = mCol.GetEnumerator
    End Function

    Public Sub Add(ByRef Item As sclsBase, ByRef sKey As String)
        mCol.Add(sKey, Item)
    End Sub

    Public Sub New()
        mCol = New Dictionary(Of String, sclsBase)
    End Sub

    Public Sub Remove(ByRef sKey As String)
        mCol.Remove(sKey)
    End Sub

    Public Function Contains(ByVal sKey As String) As Boolean
        Return mCol.ContainsKey(sKey)
    End Function

    Public Function Values() As Dictionary(Of String, sclsBase).ValueCollection
        Return mCol.Values
    End Function

    Public Function SortedValues(ByVal oComparer As IComparer) As SortedList
        ' Copies the entries into a SortedList ordered by key through the given comparer.
        Return New SortedList(mCol, oComparer)
    End Function
End Class
End Namespace
