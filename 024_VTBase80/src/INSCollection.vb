' Declares a collection whose entries can be reached both by position and by key, with removal,
' lookup and views of the keys and values.
Imports System.Runtime.InteropServices

<Guid("4857DBE6-AF33-4430-9539-FCF8BD1BF890")> _
    Public Interface INSCollection

    Overloads Sub Add(ByVal oKey As Object, ByVal oValue As Object)
    Sub Clear()
    Function Contains(ByVal oValue As Object) As Boolean
    ReadOnly Property Count() As Integer
    ''' <summary>
    ''' An Integer argument binds to this position overload, so an integer key must be passed typed
    ''' as Object to reach the key overload.
    ''' </summary>
    Default Property Item(ByVal nIndex As Integer) As Object
    Default Property Item(ByVal oKey As Object) As Object
    ReadOnly Property Key(ByVal nIndex As Integer) As Object
    Overloads Sub Remove(ByVal nIndex As Integer)
    Overloads Sub Remove(ByVal oKey As Object)
    Function IndexOfKey(ByVal oKey As Object) As Integer
    ReadOnly Property Values() As System.Collections.ICollection
    ReadOnly Property Keys() As System.Collections.ICollection
End Interface
