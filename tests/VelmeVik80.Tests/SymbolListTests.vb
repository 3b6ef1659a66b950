' Exercises the Symbol List window against an OmniData US stocks database that the tests create
' under the program folder. InstallOmniData builds that database through CreateOmniDataStocks only
' when its file is missing, so every test can call it and only the first to run creates it. Each
' test opens the window from the menu, finds its scans control through SymbolListsWindow, works it
' inside one UI call, deletes the folders and lists it made and closes the window, so the next
' test starts from the installed state.
Imports System.IO

''' <summary>
''' Edit > Symbol List through the running program, over OmniData installed in the program's
''' folder after the program started.
''' </summary>
Partial Public Class ProgramTests

    <Fact>
    Public Sub EditSymbolListOpensTheListsOfTheInstalledOmniData()
        ' Installed before the menu is clicked, so the window opened next finds the database.
        InstallOmniData()

        ' The window shows the database's folders and My Symbols; a list made there is kept.
        P.UI(Sub() P.Core.mnuEditSymbolListClick())
        ' All work on the window and its closing happen in one UI call; the log text is the
        ' failure message.
        Assert.True(P.UI(Function()
                             Dim oLists As GalteRix.ctlOmniScans = SymbolListsWindow()
                             ' Both selections must succeed: the database's Fundamentals folder,
                             ' then the My Symbols folder named by the list manager, which stays
                             ' selected so the new list is made there.
                             Dim bShown As Boolean = oLists.SelectItem("Fundamentals") AndAlso oLists.SelectItem(GalteRix.CSymbolListManager.MYSYMBOLS_FOLDER_NAME)
                             ' AndAlso skips adding symbols when the list could not be made.
                             Dim bMade As Boolean = oLists.NewList("Watch") IsNot Nothing AndAlso oLists.AddSymbols(New String() {"AAA", "BBB"})
                             oLists.FindForm().Close()
                             Return bShown AndAlso bMade
                         End Function), LogText())

        ' Opened again, the window shows the list with its symbols.
        P.UI(Sub() P.Core.mnuEditSymbolListClick())
        Assert.Equal(New String() {"AAA", "BBB"}, P.UI(Function()
                                                          Dim oLists As GalteRix.ctlOmniScans = SymbolListsWindow()
                                                          ' If Watch cannot be selected the result is empty
                                                          ' and the assert fails.
                                                          Dim asSymbols() As String = If(oLists.SelectItem("Watch"), oLists.ListedSymbols(), New String() {})
                                                          oLists.DeleteSelected(True)
                                                          oLists.FindForm().Close()
                                                          ' Sorting makes the comparison independent of the
                                                          ' order the window lists the symbols in.
                                                          Return asSymbols.OrderBy(Function(x) x).ToArray()
                                                      End Function))
    End Sub

    ''' <summary>
    ''' A technical scan of Edit > Symbol List in the program as it started: the script IDE made at
    ''' the start builds the rule's formula, and only the symbol whose last close passes it stays.
    ''' </summary>
    <Fact>
    Public Sub EditSymbolListTechnicalScanIsBuiltByTheProgramsScriptIDE()
        InstallOmniData()
        P.UI(Sub() P.Core.mnuEditSymbolListClick())
        Dim asPassed() As String = P.UI(Function()
                                       ' Each symbol gets two daily bars, yesterday at 10.5 and
                                       ' today at the close given: TTA ends at 12, TTB at 8.
                                       For Each oData In {New With {.sSymbol = "TTA", .fClose = 12.0F}, New With {.sSymbol = "TTB", .fClose = 8.0F}}
                                           Dim atBars(1) As GalteRix.TypeBar
                                           atBars(0).dDate = Date.Today.AddDays(-1) : atBars(0).tQuote.fClose = 10.5F
                                           atBars(1).dDate = Date.Today : atBars(1).tQuote.fClose = oData.fClose
                                           ' The count 2 matches the two bars in the array.
                                           GalteRix.modDataGlobal.SaveNewHistory(New GalteRix.TypeSymbol(oData.sSymbol, "US", "NYSE", VTBase80.enuSymbolType.enuSymbolTypeStock), atBars, 2, True)
                                       Next
                                       Dim oLists As GalteRix.ctlOmniScans = SymbolListsWindow()
                                       oLists.SelectItem(GalteRix.CSymbolListManager.MYSYMBOLS_FOLDER_NAME)
                                       oLists.NewList("Pair")
                                       oLists.AddSymbols(New String() {"TTA", "TTB"})
                                       oLists.NewFolder("Technical")
                                       oLists.NewList("Above 10")
                                       ' The technical list starts from Pair and keeps only the
                                       ' symbols passing its rule; with Close > 10, TTA's last
                                       ' close 12 passes and TTB's 8 fails, although both closed
                                       ' at 10.5 the day before.
                                       oLists.AddStartList("Pair")
                                       oLists.AddRule("Close > 10", True)
                                       ' The scan has its rule's formula built by the script IDE
                                       ' made at the start and leaves the passing symbols listed
                                       ' for ListedSymbols to read.
                                       oLists.RunScan()
                                       Dim asSymbols() As String = oLists.ListedSymbols()
                                       ' Each item is deleted only if it can be selected, so a
                                       ' later run can make Technical and Pair again.
                                       If oLists.SelectItem("Technical") Then oLists.DeleteSelected(True)
                                       If oLists.SelectItem("Pair") Then oLists.DeleteSelected(True)
                                       oLists.FindForm().Close()
                                       Return asSymbols
                                   End Function)
        ' SequenceEqual requires exactly TTA: a missing TTA or a kept TTB both fail.
        Assert.True({"TTA"}.SequenceEqual(asPassed), LogText())
    End Sub

    ''' <summary>
    ''' OmniData installed in the program's folder (its US stocks database), once.
    ''' </summary>
    Private Sub InstallOmniData()
        Dim sDatabase As String = Path.Combine(P.AppDir, "OmniData", "US", "Stocks.osd")
        ' An existing file means an earlier test installed it; it is kept with its lists.
        If File.Exists(sDatabase) Then Exit Sub
        CreateOmniDataStocks(sDatabase,
            "INSERT INTO [Symbols] ([Symbol],[Country],[Exchange],[Type],[Status]) VALUES ('TTA', 'US', 'NYSE', 1, 'A')",
            "INSERT INTO [Symbols] ([Symbol],[Country],[Exchange],[Type],[Status]) VALUES ('TTB', 'US', 'NYSE', 1, 'A')")
    End Sub

    ''' <summary>
    ''' OmniData's US stocks database as its install leaves it (README): the Symbols table, the
    ''' OmniScan tables with the Fundamentals folder and the Summary folder's list of all analyzed
    ''' symbols (list 1), and the versions; then the rows given.
    ''' </summary>
    Private Shared Sub CreateOmniDataStocks(ByVal sDatabase As String, ByVal ParamArray asRows() As String)
        Directory.CreateDirectory(Path.GetDirectoryName(sDatabase))
        ' Same locale connect string as the prior settings database the settings tests make.
        Dim oDB As dao.Database = VCheck.modGlobals.goDBEngine.CreateDatabase(sDatabase, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        ' The schema statements come first and the caller's rows are appended after them, so their
        ' inserts find the Symbols table; list 1, All Analyzed, sits in folder 2, Summary.
        For Each sSQL As String In New String() {
            "CREATE TABLE [Symbols] ([Symbol] TEXT(20), [Name] TEXT(80), [Country] TEXT(10), [Exchange] TEXT(20), [Type] SHORT, [Status] TEXT(1), [Classification] TEXT(10), [OmniDataClass] TEXT(10), [MGSECT] LONG, [MG_IG2] LONG, [MG_IG3] LONG, [PE] DOUBLE)",
            "CREATE TABLE [Folders] ([FolderID] LONG, [FolderName] TEXT(100), [ParentFolderID] LONG, [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [Description] TEXT(255))",
            "CREATE TABLE [Lists] ([ListID] LONG, [FolderID] LONG, [FolderLookupID] LONG, [ParentListID] LONG, [ListName] TEXT(100), [Description] TEXT(255), [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [IsAnalyzed] BIT, [IsAlwaysAnalyzed] BIT, [IsQueryBased] BIT, [BasedOn] TEXT(1), [TotalCount] LONG, [Periodicity] LONG, [Compression] LONG, [LastEdited] DATETIME, [LastCalculated] DATETIME, [SQLText] MEMO, [Script] MEMO, [Template] TEXT(255))",
            "CREATE TABLE [IndustryGroups] ([GroupId] LONG, [GroupName] TEXT(100))",
            "CREATE TABLE [FundamentalCriteria] ([Abbreviation] TEXT(20), [Name] TEXT(80), [Description] TEXT(255))",
            "CREATE TABLE [CriteriaLibrary] ([Name] TEXT(80), [Script] MEMO)",
            "CREATE TABLE [ScanSortValues] ([ListId] LONG, [Symbol] TEXT(20), [Value] DOUBLE)",
            "CREATE TABLE [Version] ([Number] TEXT(20))",
            "INSERT INTO [Version] VALUES ('2.0')",
            "INSERT INTO [Folders] VALUES (1, 'Fundamentals', 0, False, True, False, 'Fundamentals')",
            "INSERT INTO [Folders] VALUES (2, 'Summary', 0, False, False, False, 'Summary')",
            "INSERT INTO [Lists] ([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[SQLText],[Script]) VALUES (1, 2, 0, 1, 'All Analyzed', 'All Analyzed', False, False, False, True, True, True, 'U', 0, 2, 1, '', '')"}.Concat(asRows)
            ' Statements run one by one in array order.
            oDB.Execute(sSQL)
        Next
        oDB.Close()
        ' After the database is closed, CIni stores the OmniScan and database versions 2.0 in the
        ' same file, matching the Version table's row.
        Dim oSettings As New VCheck.CIni(sDatabase, "Settings")
        oSettings.SaveData("OmniScan", "Version", "2.0")
        oSettings.SaveData("Database", "Version", "2.0")
        oSettings.Dispose()
    End Sub

    Private Shared Function SymbolListsWindow() As GalteRix.ctlOmniScans
        ' Single throws unless exactly one window titled Symbol Lists is open, so callers open it
        ' from the menu first and close it when done.
        Dim oWindow As Windows.Forms.Form = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Single(Function(f) f.Text = "Symbol Lists")
        Return oWindow.Controls.OfType(Of GalteRix.ctlOmniScans).Single()
    End Function
End Class
