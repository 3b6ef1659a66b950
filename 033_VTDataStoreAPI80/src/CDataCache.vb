Option Strict Off
Option Explicit On

''' <summary>
''' Results read or written lately, by key, so that the same item is not read from the database
''' again. When it holds nCapacity items the oldest one is dropped for the next.
''' </summary>
Friend Class CDataCache

    Private mnCapacity As Integer
    Private moItems As New Dictionary(Of String, Byte())
    Private moOrder As New Queue(Of String)

    Friend Sub New(ByVal nCapacity As Integer)
        mnCapacity = nCapacity
    End Sub

    Friend Sub Reset()
        moItems.Clear()
        moOrder.Clear()
    End Sub

    ''' <summary>
    ''' True when the key is held; abData is then its data (Nothing for an item known to be absent).
    ''' </summary>
    Friend Function TryGetItem(ByVal sKey As String, ByRef abData() As Byte) As Boolean
        Return moItems.TryGetValue(sKey, abData)
    End Function

    Friend Sub SetItem(ByVal sKey As String, ByVal abData() As Byte)
        If Not moItems.ContainsKey(sKey) Then
            If moOrder.Count >= mnCapacity Then moItems.Remove(moOrder.Dequeue())
            moOrder.Enqueue(sKey)
        End If
        moItems(sKey) = abData
    End Sub

End Class
