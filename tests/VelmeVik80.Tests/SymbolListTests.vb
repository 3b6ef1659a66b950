Imports System.IO

''' <summary>
''' Edit > Symbol List through the running program, over OmniData installed in the program's
''' folder after the program started.
''' </summary>
Partial Public Class ProgramTests

    <Fact>
    Public Sub EditSymbolListOpensTheListsOfTheInstalledOmniData()
        InstallOmniData()

        ' The window shows the database's folders and My Symbols; a list made there is kept.
        P.UI(Sub() P.Core.mnuEditSymbolListClick())
        Assert.True(P.UI(Function()
                             Dim oLists As GalteRix.ctlOmniScans = SymbolListsWindow()
                             Dim bShown As Boolean = oLists.SelectItem("Fundamentals") AndAlso oLists.SelectItem(GalteRix.CSymbolListManager.MYSYMBOLS_FOLDER_NAME)
                             Dim bMade As Boolean = oLists.NewList("Watch") IsNot Nothing AndAlso oLists.AddSymbols(New String() {"AAA", "BBB"})
                             oLists.FindForm().Close()
                             Return bShown AndAlso bMade
                         End Function), LogText())

        ' Opened again, the window shows the list with its symbols.
        P.UI(Sub() P.Core.mnuEditSymbolListClick())
        Assert.Equal(New String() {"AAA", "BBB"}, P.UI(Function()
                                                          Dim oLists As GalteRix.ctlOmniScans = SymbolListsWindow()
                                                          Dim asSymbols() As String = If(oLists.SelectItem("Watch"), oLists.ListedSymbols(), New String() {})
                                                          oLists.DeleteSelected(True)
                                                          oLists.FindForm().Close()
                                                          Return asSymbols.OrderBy(Function(x) x).ToArray()
                                                      End Function))
    End Sub

    ''' <summary>
    ''' OmniData installed in the program's folder (its US stocks database), once.
    ''' </summary>
    Private Sub InstallOmniData()
        Dim sDatabase As String = Path.Combine(P.AppDir, "OmniData", "US", "Stocks.osd")
        If File.Exists(sDatabase) Then Exit Sub
        Directory.CreateDirectory(Path.GetDirectoryName(sDatabase))
        Dim oDB As dao.Database = VCheck.modGlobals.goDBEngine.CreateDatabase(sDatabase, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        For Each sSQL As String In New String() {
            "CREATE TABLE [Symbols] ([Symbol] TEXT(20), [Type] SHORT, [Status] TEXT(1))",
            "CREATE TABLE [Folders] ([FolderID] LONG, [FolderName] TEXT(100), [ParentFolderID] LONG, [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [Description] TEXT(255))",
            "CREATE TABLE [Lists] ([ListID] LONG, [FolderID] LONG, [FolderLookupID] LONG, [ParentListID] LONG, [ListName] TEXT(100), [Description] TEXT(255), [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [IsAnalyzed] BIT, [IsAlwaysAnalyzed] BIT, [IsQueryBased] BIT, [BasedOn] TEXT(1), [TotalCount] LONG, [Periodicity] LONG, [Compression] LONG, [LastEdited] DATETIME, [LastCalculated] DATETIME, [SQLText] MEMO, [Script] MEMO, [Template] TEXT(255))",
            "CREATE TABLE [IndustryGroups] ([GroupId] LONG, [GroupName] TEXT(100))",
            "CREATE TABLE [FundamentalCriteria] ([Abbreviation] TEXT(20), [Name] TEXT(80), [Description] TEXT(255))",
            "CREATE TABLE [CriteriaLibrary] ([Name] TEXT(80), [Script] MEMO)",
            "CREATE TABLE [Version] ([Number] TEXT(20))",
            "INSERT INTO [Version] VALUES ('2.0')",
            "INSERT INTO [Folders] VALUES (1, 'Fundamentals', 0, False, True, False, 'Fundamentals')"}
            oDB.Execute(sSQL)
        Next
        oDB.Close()
        Dim oSettings As New VCheck.CIni(sDatabase, "Settings")
        oSettings.SaveData("OmniScan", "Version", "2.0")
        oSettings.Dispose()
    End Sub

    Private Shared Function SymbolListsWindow() As GalteRix.ctlOmniScans
        Dim oWindow As Windows.Forms.Form = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Single(Function(f) f.Text = "Symbol Lists")
        Return oWindow.Controls.OfType(Of GalteRix.ctlOmniScans).Single()
    End Function
End Class
