' Keeps one CGeometry row per list and symbol, keyed by the list name, "|" and the symbol key,
' with case ignored. A parallel dictionary counts the references on each key, and the lock on
' mcolGeometry guards both collections. GetReference creates a row on its first request and counts
' it, FreeReference counts down and drops the row at zero, and GetList copies the rows of one list
' out under that lock.
Option Strict Off
Option Explicit On
Imports VTBase80

''' <summary>
''' The analysis results of the symbols of the lists (CGeometry): one row for each list and symbol,
''' shared by all who ask for it and dropped when the last of them frees it.
''' </summary>
<ComClass(CGeometryServer.ClassId, CGeometryServer.InterfaceId)> _
Public Class CGeometryServer

    Public Const ClassId As String = "B27DB59B-8CC9-4895-B141-1E279E6C7E92"
    Public Const InterfaceId As String = "11A45350-015E-434A-B9F3-86E580437C13"

    Private ReadOnly mcolGeometry As New SortedList(Of String, CGeometry)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mcolReferences As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

    Public Function GetReference(ByVal sList As String, ByVal sSymbol As String, ByVal sName As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sGroup As String, ByVal nSymbolType As enuSymbolType) As CGeometry
        Dim sKey As String = KeyOf(sList, sSymbol, sCountry, sExchange, nSymbolType)
        Dim oGeometry As CGeometry = Nothing

        SyncLock mcolGeometry
            If Not mcolGeometry.TryGetValue(sKey, oGeometry) Then
                oGeometry = New CGeometry(sList, sSymbol, sName, sCountry, sExchange, sGroup, nSymbolType)
                mcolGeometry.Add(sKey, oGeometry)
                ' The count starts at 0 so the increment below gives a new row 1; sName and sGroup
                ' are taken only from this first request.
                mcolReferences(sKey) = 0
            End If
            mcolReferences(sKey) += 1
        End SyncLock
        Return oGeometry
    End Function

    Public Sub FreeReference(ByVal oGeometry As CGeometry)
        If oGeometry Is Nothing Then Exit Sub
        ' The key is rebuilt from the row's own fields, so it matches the key the row was stored
        ' under.
        Dim sKey As String = KeyOf(oGeometry.List, oGeometry.Symbol, oGeometry.Country, oGeometry.Exchange, oGeometry.SymbolType)

        SyncLock mcolGeometry
            ' A free on a row that is already dropped does nothing.
            If Not mcolReferences.ContainsKey(sKey) Then Exit Sub
            mcolReferences(sKey) -= 1
            ' Once dropped, a later GetReference for the same key builds a new CGeometry, and
            ' holders of the old one keep an object the server no longer lists.
            If mcolReferences(sKey) <= 0 Then
                mcolReferences.Remove(sKey)
                mcolGeometry.Remove(sKey)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' The rows of a list, in symbol order (what a list view shows).
    ''' </summary>
    Public Function GetList(ByVal sList As String) As CGeometry()
        Dim colRows As New List(Of CGeometry)
        SyncLock mcolGeometry
            For Each oGeometry As CGeometry In mcolGeometry.Values
                ' Keys begin with the list name, so a list's rows come out in the order of their
                ' keys.
                If StrComp(oGeometry.List, sList, CompareMethod.Text) = 0 Then colRows.Add(oGeometry)
            Next
        End SyncLock
        Return colRows.ToArray()
    End Function

    Private Shared Function KeyOf(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return sList & "|" & CProcessUtils.Key(sSymbol, sCountry, sExchange, nSymbolType)
    End Function

End Class
