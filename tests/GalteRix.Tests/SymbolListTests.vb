' Drives the symbol list manager and the ctlOmniScans control on the shared program folder. The
' control works on its current selection: NewList, NewGroup, AddSymbols, AddStartList, AddRule,
' RunScan and the rename and delete calls act on whatever was last selected or created. For that
' reason each test selects or creates a folder or list before acting. Most tests delete what they
' made at the end, so that other tests in the collection see the same lists. Persistence is
' checked by reloading, either from the database or from the My Symbols and My Groups files.
Imports System.IO

''' <summary>Edit > Symbol List: folders, lists, symbols, custom groups and rules.</summary>
<Collection("OmniData")>
Public Class SymbolListTests

    Private ReadOnly moFixture As COmniDataFixture

    Public Sub New(ByVal oFixture As COmniDataFixture)
        moFixture = oFixture
    End Sub

    ''' <summary>
    ''' Shorthand for the process-wide goSymbolListManager, so every test here works on the same
    ''' instance.
    ''' </summary>
    Private Shared ReadOnly Property Manager() As CSymbolListManager
        Get
            Return modNSDataMain.goSymbolListManager
        End Get
    End Property

    <Fact>
    Public Sub FoldersAndListsAreCreatedRenamedAndDeletedInTheDatabase()
        ' The fixture opens OmniScans before any test runs; the manager calls below need it open.
        Assert.True(moFixture.OmniScans.IsInitialized)
        ' With Nothing given, no parent folder is passed; the folder gets its name afterwards
        ' through RenameFolder.
        Dim oFolder As CSymbolListFolder = Manager.AddFolder(Nothing)
        Assert.NotNull(oFolder)
        Assert.True(Manager.RenameFolder(oFolder, "My Scans"))
        Dim oList As CSymbolList = Manager.AddSymbolList(oFolder, enuListType.enuCustomList, "")
        ' A newly added list carries a negative ID.
        Assert.True(CInt(oList.ListID) < 0)
        Assert.True(Manager.RenameList(oList, "Cheap"))

        ' What the database holds comes back when the lists are loaded again.
        Assert.True(Manager.LoadAllLists())
        Dim oLoaded As CSymbolList = Manager.FindListByName("Cheap")
        Assert.NotNull(oLoaded)
        Assert.Equal("My Scans", Manager.FindFolderByID(Nothing, oLoaded.FolderID).FolderName)
        ' The list is also known to the manager as a field under its short name.
        Assert.True(Manager.FieldExists(oLoaded.ListShortName))

        Assert.True(Manager.DeleteList(oLoaded, True))
        Assert.True(Manager.DeleteFolder(Manager.FindFolderByName(Nothing, "My Scans"), True))
        ' Reloading again shows that the deletes reached the database and not just the in-memory
        ' lists.
        Assert.True(Manager.LoadAllLists())
        Assert.Null(Manager.FindListByName("Cheap"))
        Assert.Null(Manager.FindFolderByName(Nothing, "My Scans"))
    End Sub

    <Fact>
    Public Sub MySymbolsListTakesSymbolsAddedRemovedImportedAndExportedAsTextFiles()
        Using oControl As New ctlOmniScans
            oControl.Reload()
            ' Selecting My Symbols makes the next NewList a static list stored in that folder.
            Assert.True(oControl.SelectItem(CSymbolListManager.MYSYMBOLS_FOLDER_NAME))
            Dim oList As CSymbolList = oControl.NewList("Watch")
            Assert.True(oList.IsStatic)
            ' An exchange prefix is accepted, and the symbol is listed bare, as ZZZ.
            Assert.True(oControl.AddSymbols(New String() {"AAA", "NASDAQ:ZZZ"}))
            Assert.Equal(New String() {"AAA", "ZZZ"}, oControl.ListedSymbols().OrderBy(Function(s) s).ToArray())

            ' The list is a folder of text files under My Symbols: it comes back when loaded again.
            oControl.ReloadMySymbols()
            Assert.True(oControl.SelectItem("Watch"))
            Assert.Equal(2, oControl.SelectedList.Count)

            Dim sImport As String = Path.Combine(moFixture.Folder.AppFolder, "import.txt")
            ' The file holds one full country:exchange:symbol line, one bare symbol and a blank
            ' line. After the import and removing ZZZ, the list has 2 + 2 − 1 = 3 symbols; the
            ' blank line adds none.
            File.WriteAllText(sImport, "US:NYSE:CCC" & vbCrLf & "BBB" & vbCrLf & vbCrLf)
            Assert.True(oControl.ImportSymbols(sImport))
            Assert.True(oControl.RemoveSymbols(New String() {"ZZZ"}))
            Dim sExport As String = Path.Combine(moFixture.Folder.AppFolder, "export.txt")
            Assert.True(oControl.ExportSymbols(sExport))
            ' Each symbol is exported as country:exchange:symbol. The bare imports are filled in,
            ' AAA on NYSE and BBB on NASDAQ.
            Assert.Equal(New String() {"US:NASDAQ:BBB", "US:NYSE:AAA", "US:NYSE:CCC"}, File.ReadAllLines(sExport).OrderBy(Function(s) s).ToArray())

            Assert.True(oControl.DeleteSelected(True))
            ' Once deleted, Watch can no longer be selected.
            Assert.False(oControl.SelectItem("Watch"))
        End Using
    End Sub

    <Fact>
    Public Sub CustomGroupKeepsItsSymbolsAndIsRenamedAndDeleted()
        Using oControl As New ctlOmniScans
            oControl.Reload()
            ' The first argument is the group's symbol. A second group with the same symbol gets
            ' Nothing.
            Dim oGroup As CSymbolList = oControl.NewGroup("TECH", "Technology")
            Assert.True(oGroup.IsCustomGroup)
            Assert.Null(oControl.NewGroup("TECH", "Again"))
            Assert.True(oControl.AddSymbols(New String() {"AAA", "BBB"}))
            ' The new group stays selected, so both the AddSymbols above and this rename act on
            ' it.
            Assert.True(oControl.RenameSelected("Tech Stocks"))

            ' The group is a file of My Groups, named by its name and symbol.
            Dim oGroups As New CCustomGroupManager
            ' A separate CCustomGroupManager reads the folder anew. It sees both the new name and
            ' the two symbols, so the control wrote them to the group file.
            oGroups.Initialize(Path.Combine(moFixture.Folder.AppFolder, "My Groups"))
            Assert.Equal("Tech Stocks", oGroups.Groups("TECH").Name)
            Assert.Equal(2, oGroups.Groups("TECH").Count)

            ' In the control a group is shown as "Name (SYMBOL)"; its file name has no space
            ' before the parenthesis.
            Assert.True(oControl.SelectItem("Tech Stocks (TECH)"))
            Assert.True(oControl.DeleteSelected(True))
            Assert.False(File.Exists(Path.Combine(Path.Combine(moFixture.Folder.AppFolder, "My Groups"), "Tech Stocks(TECH).TXT")))
        End Using
    End Sub

    <Fact>
    Public Sub ScanRulesSelectTheActiveSymbolsThatPassThem()
        Using oControl As New ctlOmniScans
            oControl.Reload()
            oControl.NewFolder("Rules")
            Dim oScan As CSymbolList = oControl.NewList("Low PE")
            ' The scan starts from All Stocks and keeps only what passes its rules.
            Assert.True(oControl.AddStartList("All Stocks"))
            Dim oRule As CCriteriaRule = oControl.AddRule("[PE] < 30")
            ' Of the stocks with a PE under 30, AAA and BBB are active and are kept.
            Assert.True(oControl.RunScan())

            ' DDD's PE is low too, but it isn't active.
            Assert.Equal(2, oScan.Count)
            Assert.Equal(2, oRule.SymbolCount)
            Assert.Equal(New String() {"AAA", "BBB"}, oControl.ListedSymbols().OrderBy(Function(s) s).ToArray())

            ' Each rule counts what passes it and the rules before it.
            Dim oRule2 As CCriteriaRule = oControl.AddRule("[MKTCAP] > 150")
            Assert.True(oControl.RunScan())
            Assert.Equal(2, oRule.SymbolCount)
            Assert.Equal(1, oRule2.SymbolCount)
            Assert.Equal(New String() {"BBB"}, oControl.ListedSymbols())
        End Using
    End Sub

    ''' A custom group read from its file, as OmniScans opens it, is renamed in its folder too.
    <Fact>
    Public Sub CustomGroupLoadedFromItsFileIsRenamed()
        Dim sGroups As String = Path.Combine(moFixture.Folder.AppFolder, "My Groups")
        Using oControl As New ctlOmniScans
            oControl.Reload()
            Assert.NotNull(oControl.NewGroup("CHIP", "Chips"))
            Assert.True(oControl.AddSymbols(New String() {"AAA"}))
            ' Re-reading My Groups through the global manager loads CHIP from its file. The rename
            ' below then acts on that file-loaded group.
            modNSDataMain.goGroupsManager.Initialize(sGroups)
            Assert.True(oControl.SelectItem("Chips (CHIP)"))
            Assert.True(oControl.RenameSelected("Semis"))
            ' The file name follows the rename: Chips(CHIP).TXT becomes Semis(CHIP).TXT.
            Assert.True(File.Exists(Path.Combine(sGroups, "Semis(CHIP).TXT")))
            Assert.True(oControl.SelectItem("Semis (CHIP)"))
            Assert.True(oControl.DeleteSelected(True))
        End Using
    End Sub

    <Fact>
    Public Sub ScanWhoseRuleNamesAnUnknownFieldDoesNotCompile()
        Using oControl As New ctlOmniScans
            oControl.Reload()
            oControl.NewFolder("Unknown Field")
            Dim oScan As CSymbolList = oControl.NewList("No Such Field")
            oControl.AddRule("[NOSUCH] < 3")
            ' NOSUCH is not a known field, so Compile fails; the list is still made and selected,
            ' and deleted below.
            Assert.False(oScan.Compile(""))
            Assert.True(oControl.DeleteSelected(True))
        End Using
    End Sub

    ''' A technical formula rule is built by the script IDE as the list's project and run on each
    ''' symbol's bars: only the symbols whose last close passes it stay.
    <Fact>
    Public Sub TechnicalScanKeepsTheSymbolsWhoseBarsPassTheFormula()
        ' These globals are created fresh just for this test: process status, the script IDE with
        ' its compile globals, and a VBA folder in the program folder. It also replaces
        ' goTradePeriodMgr, goDPMgr, goIndiLib and the options data manager.
        goProcess = New CProcessStatus
        Directory.CreateDirectory(Path.Combine(moFixture.Folder.AppFolder, "VBA"))
        VTVBA80.goIDE = New VTVBA80.CIDE
        VTVBA80.goIDE.InitCompileGlobals()
        VTUtility80.goTradePeriodMgr = New VTProcess80.CTradePeriodMgr
        modNSDataMain.goDPMgr = New VTProcess80.CDPMgr
        modNSDataMain.goIndiLib = New VTIndi80.CIndicatorLib
        goGlobals.goOptionsDataManager = New COptionsDataManager
        ' Both symbols get a previous close of 10.5. Their last closes are 12 for BBB and 8 for
        ' CCC, so only BBB is above 10 on its last bar.
        For Each oData In {New With {.sSymbol = "BBB", .sExchange = "NASDAQ", .fClose = 12.0F}, New With {.sSymbol = "CCC", .sExchange = "NYSE", .fClose = 8.0F}}
            Dim atBars(1) As TypeBar
            atBars(0).dDate = Date.Today.AddDays(-1) : atBars(0).tQuote.fClose = 10.5F
            atBars(1).dDate = Date.Today : atBars(1).tQuote.fClose = oData.fClose
            ' Two bars are written as each symbol's history, which the formula rule is then run
            ' on.
            modDataGlobal.SaveNewHistory(New TypeSymbol(oData.sSymbol, "US", oData.sExchange, enuSymbolType.enuSymbolTypeStock), atBars, 2, True)
        Next
        Try
            Using oControl As New ctlOmniScans
                oControl.Reload()
                Assert.True(oControl.SelectItem(CSymbolListManager.MYSYMBOLS_FOLDER_NAME))
                oControl.NewList("Pair")
                Assert.True(oControl.AddSymbols(New String() {"BBB", "CCC"}))
                oControl.NewFolder("Technical")
                oControl.NewList("Above 10")
                Assert.True(oControl.AddStartList("Pair"))
                ' The True argument makes this a technical formula rule, evaluated on bars rather
                ' than on list fields.
                Dim oRule As CCriteriaRule = oControl.AddRule("Close > 10", True)
                Assert.True(oControl.RunScan())
                Assert.Equal(1, oRule.SymbolCount)
                Assert.Equal(New String() {"BBB"}, oControl.ListedSymbols())
                Assert.True(oControl.SelectItem("Pair"))
                Assert.True(oControl.DeleteSelected(True))
            End Using
        Finally
            ' Disposed and cleared in Finally so no later test finds this IDE in the global.
            VTVBA80.goIDE.Dispose()
            VTVBA80.goIDE = Nothing
        End Try
    End Sub

End Class
