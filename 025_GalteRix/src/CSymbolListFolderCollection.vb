Option Strict Off
Option Explicit On

''' <summary>
''' The folders of symbol lists, in the order the list manager shows them (the My Symbols folder
''' first).
''' </summary>
Public Class CSymbolListFolderCollection
    Inherits CollectionBase

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CSymbolListFolder
        Get
            Return CType(List.Item(nIndex), CSymbolListFolder)
        End Get
    End Property

    Public Function AddFolder(ByVal oFolder As CSymbolListFolder) As CSymbolListFolder
        List.Add(oFolder)
        Return oFolder
    End Function

    Public Sub Insert(ByVal nIndex As Integer, ByVal oFolder As CSymbolListFolder)
        List.Insert(nIndex, oFolder)
    End Sub

    Public Function Contains(ByVal oFolder As CSymbolListFolder) As Boolean
        Return List.Contains(oFolder)
    End Function

    Public Sub Remove(ByVal oFolder As CSymbolListFolder)
        List.Remove(oFolder)
    End Sub

End Class
