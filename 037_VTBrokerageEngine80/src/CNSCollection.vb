Imports VTBase80

''' <summary>
''' A keyed collection kept in key order, reachable by key or by position. As INSCollection says,
''' an Integer argument to Item and Remove is a position; a key that is an Integer goes in as an
''' Object. Contains looks for a key.
''' </summary>
Public Class CNSCollection
    Implements INSCollection

    Private mcolItems As New SortedList

    Public Sub Add(ByVal oKey As Object, ByVal oValue As Object) Implements INSCollection.Add
        mcolItems.Add(oKey, oValue)
    End Sub

    Public Sub Clear() Implements INSCollection.Clear
        mcolItems.Clear()
    End Sub

    Public Function Contains(ByVal oKey As Object) As Boolean Implements INSCollection.Contains
        Return mcolItems.ContainsKey(oKey)
    End Function

    Public ReadOnly Property Count() As Integer Implements INSCollection.Count
        Get
            Return mcolItems.Count
        End Get
    End Property

    Default Public Property Item(ByVal nIndex As Integer) As Object Implements INSCollection.Item
        Get
            Return mcolItems.GetByIndex(nIndex)
        End Get
        Set(ByVal oValue As Object)
            mcolItems.SetByIndex(nIndex, oValue)
        End Set
    End Property

    Default Public Property Item(ByVal oKey As Object) As Object Implements INSCollection.Item
        Get
            Return mcolItems(oKey)
        End Get
        Set(ByVal oValue As Object)
            mcolItems(oKey) = oValue
        End Set
    End Property

    Public ReadOnly Property Key(ByVal nIndex As Integer) As Object Implements INSCollection.Key
        Get
            Return mcolItems.GetKey(nIndex)
        End Get
    End Property

    Public Sub Remove(ByVal nIndex As Integer) Implements INSCollection.Remove
        mcolItems.RemoveAt(nIndex)
    End Sub

    Public Sub Remove(ByVal oKey As Object) Implements INSCollection.Remove
        mcolItems.Remove(oKey)
    End Sub

    Public Function IndexOfKey(ByVal oKey As Object) As Integer Implements INSCollection.IndexOfKey
        Return mcolItems.IndexOfKey(oKey)
    End Function

    Public ReadOnly Property Values() As ICollection Implements INSCollection.Values
        Get
            Return mcolItems.Values
        End Get
    End Property

    Public ReadOnly Property Keys() As ICollection Implements INSCollection.Keys
        Get
            Return mcolItems.Keys
        End Get
    End Property

End Class
