Imports System.IO

''' <summary>Edit > Symbol List: folders, lists, symbols, custom groups and rules.</summary>
<Collection("OmniData")>
Public Class SymbolListTests

    Private ReadOnly moFixture As COmniDataFixture

    Public Sub New(ByVal oFixture As COmniDataFixture)
        moFixture = oFixture
    End Sub

    Private Shared ReadOnly Property Manager() As CSymbolListManager
        Get
            Return modNSDataMain.goSymbolListManager
        End Get
    End Property

    <Fact>
    Public Sub FoldersAndListsAreCreatedRenamedAndDeletedInTheDatabase()
        Assert.True(moFixture.OmniScans.IsInitialized)
        Dim oFolder As CSymbolListFolder = Manager.AddFolder(Nothing)
        Assert.NotNull(oFolder)
        Assert.True(Manager.RenameFolder(oFolder, "My Scans"))
        Dim oList As CSymbolList = Manager.AddSymbolList(oFolder, enuListType.enuCustomList, "")
        Assert.True(CInt(oList.ListID) < 0)
        Assert.True(Manager.RenameList(oList, "Cheap"))

        ' What the database holds comes back when the lists are loaded again.
        Assert.True(Manager.LoadAllLists())
        Dim oLoaded As CSymbolList = Manager.FindListByName("Cheap")
        Assert.NotNull(oLoaded)
        Assert.Equal("My Scans", Manager.FindFolderByID(Nothing, oLoaded.FolderID).FolderName)
        Assert.True(Manager.FieldExists(oLoaded.ListShortName))

        Assert.True(Manager.DeleteList(oLoaded, True))
        Assert.True(Manager.DeleteFolder(Manager.FindFolderByName(Nothing, "My Scans"), True))
        Assert.True(Manager.LoadAllLists())
        Assert.Null(Manager.FindListByName("Cheap"))
        Assert.Null(Manager.FindFolderByName(Nothing, "My Scans"))
    End Sub

End Class
