Imports System.Runtime.InteropServices

''' <summary>
''' The three GUIDs are the COM class, interface and event IDs; changing them breaks COM clients
''' built against them.
''' </summary>
<ComClass("74A17B21-541B-4454-A605-D0C7AA8E28B7", "073D817D-6D6E-413A-BC00-BDE9B3B8A3BB", "8E689F1A-C907-4E41-A440-3ABD6EEECD7F")> Public Class CSymbolListCollection
Inherits CollectionBase

   '  [Cell subscript] For a simple cell range, the property specifies the element at the given
   '  index position in the collection.
   Default Public Property Item(ByVal index As Integer) As CSymbolList
      Get
         Dim sNativeInfo As String = String.Empty
         Try
            ' An index outside 0 to Count - 1 returns Nothing rather than throwing, e.g. index 3
            ' in a two-item collection.
            If index >= 0 AndAlso index < List.Count Then
               Return CType(List.Item(index), CSymbolList)
            Else
               Return Nothing
            End If
         Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' Inside a Catch, Err is set from ex. After logging, the getter returns Nothing.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Get
      Set(ByVal Value As CSymbolList)
         ' Unlike the getter this is unguarded, so a bad index raises ArgumentOutOfRangeException
         ' from CollectionBase.
         List(index) = Value
      End Set
   End Property

   '  AddList method. Used to add CSymbolLists objects to the collection.
   Public Function AddList(ByVal oSymbolList As CSymbolList) As CSymbolList
      Dim sNativeInfo As String = String.Empty
      Try
         ' CollectionBase rejects Nothing with ArgumentNullException, so adding Nothing goes
         ' through the filter and AddList returns Nothing.
         List.Add(oSymbolList)
         AddList = oSymbolList
      Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
         VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

   Public Overloads Function IndexOf(ByVal oSymbolList As CSymbolList) As Integer
      Dim sNativeInfo As String = String.Empty
      Try
         ' A logged failure leaves the result at 0, not -1.
         IndexOf = List.IndexOf(oSymbolList)
      Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
         VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

   Public Overloads Function IndexOf(ByVal sListID As String) As Integer
      Dim sNativeInfo As String = String.Empty
      Try
         Dim i As Integer

         For i = 0 To List.Count - 1
            ' Entries are checked in order, so with duplicate IDs the lowest index wins.
            If (CType(List.Item(i), CSymbolList).ListID = sListID) Then
               IndexOf = i
               Exit Function
            End If
         Next

         ' Reached only when nothing matched, including an empty collection.
         IndexOf = -1
      Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
         VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

   '  Insert method. Inserts the given object at the specified index position.
   Public Function Insert(ByVal index As Integer, ByVal oSymbolList As CSymbolList) As Boolean
      Dim sNativeInfo As String = String.Empty
      Try
         List.Insert(index, oSymbolList)
         Insert = True
      Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
         VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

    '  Remove method. Removes the member specified from the collection.
   Public Overloads Function Remove(ByVal sListID As String) As Boolean
      Dim sNativeInfo As String = String.Empty
      Try
         Dim nIndex As Integer

         ' Need to get the index at which the item is found
         nIndex = IndexOf(sListID)
         ' Check to see if we really got a valid index back from the Lookup method.
         If nIndex >= 0 AndAlso nIndex < List.Count Then
            ' A valid index was returned. Use it to remove the member from the collection.
            List.RemoveAt(nIndex)
            Remove = True
         Else
            ' The string value given did not return a valid index. 
            Remove = False
         End If
      Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
         VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

   Public Overloads Function Remove(ByVal oSymbolList As CSymbolList) As Boolean
      Dim sNativeInfo As String = String.Empty
      Try
         ' CollectionBase.Remove throws ArgumentException for a value it does not hold, so
         ' membership is checked first to return False instead.
         If List.Contains(oSymbolList) Then
            List.Remove(oSymbolList)
            Remove = True
         Else
            Remove = False
         End If
      Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
         VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

   '  Exists method. Tests the given object to determine if
   '  it is a member of the collection.
   Public Function Contains(ByVal oSymbolList As CSymbolList) As Boolean
      Dim sNativeInfo As String = String.Empty
      Try
         Contains = List.Contains(oSymbolList)
      Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
         VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Function

   '  Count method. Retrieves the number of items in the collection.
   Public ReadOnly Property Count() As Integer
      Get
         Dim sNativeInfo As String = String.Empty
         Try
            ' A logged failure returns 0.
            Count = List.Count
         Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Get
   End Property

End Class
