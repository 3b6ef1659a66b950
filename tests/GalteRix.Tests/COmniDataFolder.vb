' Builds a throwaway program folder under the temp directory and points the program's process-wide
' state at it: the app path, the error log, the globals with their settings file, and the shared
' data folder variable. It then creates the US stocks symbols database with DAO, creates its
' tables, and seeds version, folders, lists, criteria, an industry group and four symbols. Version
' settings are stored next to the database. UseServer is called later, once a server's port is
' known, to write the data service settings. Because the constructor sets globals and an
' environment variable, each new instance sends everything to its own folder.
Imports System.IO

''' <summary>
''' A program folder for the tests (AppPath) with OmniData installed as the install package
''' leaves it: the US stock symbols database with its OmniScan tables, a system list and a few
''' symbols, and the settings files that point the library at it and at a data server.
''' </summary>
Friend Class COmniDataFolder

    Public ReadOnly AppFolder As String
    Public ReadOnly RootPath As String
    Public ReadOnly SymbolsDatabase As String

    Public Sub New()
        ' The shared "GalteRix.Tests" folder gathers every test folder, and the GUID part keeps
        ' each instance apart.
        AppFolder = Path.Combine(Path.GetTempPath(), "GalteRix.Tests", Guid.NewGuid.ToString("N"))
        RootPath = Path.Combine(AppFolder, "OmniData")
        SymbolsDatabase = Path.Combine(Path.Combine(RootPath, "US"), "Stocks.osd")
        ' "Database" is where UseServer writes its settings file, so it is created up front.
        Directory.CreateDirectory(Path.Combine(AppFolder, "Database"))
        Directory.CreateDirectory(Path.GetDirectoryName(SymbolsDatabase))
        VCheck.modGlobals.gsAppPath = AppFolder
        InitError(AppFolder, "GalteRix.Tests.log")
        ' A CGlobals set earlier in the process is reused, but its AutoTesting flag and its
        ' settings file are replaced here.
        If goGlobals Is Nothing Then goGlobals = New CGlobals
        goGlobals.AutoTesting = True
        goGlobals.goIni = New CIni(Path.Combine(AppFolder, "VelmeVik.otd"), "INI")
        ' DALRIZA.INI lies in the machine's shared data folder: here the test folder.
        Environment.SetEnvironmentVariable("XDG_DATA_DIRS", AppFolder)
        ' The Path entry names RootPath, the folder that holds US and Stocks.osd.
        File.WriteAllText(Path.Combine(AppFolder, "DALRIZA.INI"), "[OmniData]" & vbCrLf & "Path=" & RootPath & vbCrLf)

        ' This uses the program's shared DAO engine. DAO's CreateDatabase fails if the file
        ' already exists, which the GUID folder prevents.
        Dim oDB As dao.Database = VCheck.modGlobals.goDBEngine.CreateDatabase(SymbolsDatabase, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        ' The CREATE statements come first because the INSERTs need their tables. Columns that an
        ' INSERT leaves out stay Null. The SQLText of list 5, "[Type] = 1", matches every one of
        ' the four seeded symbols, since each has Type 1.
        For Each sSQL As String In New String() {
            "CREATE TABLE [Symbols] ([Symbol] TEXT(20), [Name] TEXT(80), [Country] TEXT(10), [Exchange] TEXT(20), [Type] SHORT, [Status] TEXT(1), [Classification] TEXT(10), [OmniDataClass] TEXT(10), [MemberOf] TEXT(255), [ParentSymbol] TEXT(20), [MGSECT] LONG, [MG_IG2] LONG, [MG_IG3] LONG, [StaticLists] TEXT(255), [PE] DOUBLE, [MKTCAP] DOUBLE)",
            "CREATE TABLE [Folders] ([FolderID] LONG, [FolderName] TEXT(100), [ParentFolderID] LONG, [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [Description] TEXT(255))",
            "CREATE TABLE [Lists] ([ListID] LONG, [FolderID] LONG, [FolderLookupID] LONG, [ParentListID] LONG, [ListName] TEXT(100), [Description] TEXT(255), [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [IsAnalyzed] BIT, [IsAlwaysAnalyzed] BIT, [IsQueryBased] BIT, [BasedOn] TEXT(1), [TotalCount] LONG, [Periodicity] LONG, [Compression] LONG, [LastEdited] DATETIME, [LastCalculated] DATETIME, [SQLText] MEMO, [Script] MEMO, [Template] TEXT(255))",
            "CREATE TABLE [IndustryGroups] ([GroupId] LONG, [GroupName] TEXT(100))",
            "CREATE TABLE [FundamentalCriteria] ([Abbreviation] TEXT(20), [Name] TEXT(80), [Description] TEXT(255))",
            "CREATE TABLE [CriteriaLibrary] ([Name] TEXT(80), [Script] MEMO)",
            "CREATE TABLE [Version] ([Number] TEXT(20))",
            "CREATE TABLE [ScanSortValues] ([ListId] LONG, [Symbol] TEXT(20), [Value] DOUBLE)",
            "INSERT INTO [Version] VALUES ('2.0')",
            "INSERT INTO [Folders] VALUES (1, 'Fundamentals', 0, False, True, False, 'Fundamentals')",
            "INSERT INTO [Folders] VALUES (2, 'Summary', 0, False, False, False, 'Summary')",
            "INSERT INTO [Lists] ([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[SQLText],[Script]) VALUES (1, 2, 0, 1, 'All Analyzed', 'All Analyzed', False, False, False, True, True, True, 'U', 0, 2, 1, '', '')",
            "INSERT INTO [Lists] ([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[SQLText],[Script]) VALUES (5, 1, 0, 5, 'All Stocks', 'All Stocks', False, True, False, True, True, True, 'F', 0, 2, 1, '[Type] = 1', '')",
            "INSERT INTO [FundamentalCriteria] VALUES ('PE', 'P/E Ratio', 'Price to earnings')",
            "INSERT INTO [IndustryGroups] VALUES (1, 'Technology')",
            "INSERT INTO [Symbols] ([Symbol],[Name],[Country],[Exchange],[Type],[Status],[MGSECT],[PE],[MKTCAP]) VALUES ('AAA', 'Aaa Corp', 'US', 'NYSE', 1, 'A', 1, 10, 100)",
            "INSERT INTO [Symbols] ([Symbol],[Name],[Country],[Exchange],[Type],[Status],[MGSECT],[PE],[MKTCAP]) VALUES ('BBB', 'Bbb Inc', 'US', 'NASDAQ', 1, 'A', 1, 25, 200)",
            "INSERT INTO [Symbols] ([Symbol],[Name],[Country],[Exchange],[Type],[Status],[MGSECT],[PE],[MKTCAP]) VALUES ('CCC', 'Ccc Ltd', 'US', 'NYSE', 1, 'A', 1, 40, 300)",
            "INSERT INTO [Symbols] ([Symbol],[Name],[Country],[Exchange],[Type],[Status],[MGSECT],[PE],[MKTCAP]) VALUES ('DDD', 'Ddd Co', 'US', 'NYSE', 1, 'D', 1, 5, 50)"}
            ' A statement that fails throws, which stops the construction partway.
            oDB.Execute(sSQL)
        Next
        ' The database is closed before CIni opens the same file.
        oDB.Close()

        Dim oSettings As New CIni(SymbolsDatabase, "Settings")
        ' Both settings record 2.0, matching the row inserted into the Version table.
        oSettings.SaveData("OmniScan", "Version", "2.0")
        oSettings.SaveData("Database", "Version", "2.0")
        oSettings.Dispose()
    End Sub

    ''' <summary>Points the data service settings at the stand-in server.</summary>
    Public Sub UseServer(ByVal nGatewayPort As Integer)
        ' The file is overwritten on each call, so the latest server's port is the one used. The
        ' loopback address keeps the connection on this machine.
        File.WriteAllText(Path.Combine(Path.Combine(AppFolder, "Database"), "OmniData.ini"), "[OmniData]" & vbCrLf & "GatewaySrv=127.0.0.1:" & nGatewayPort & vbCrLf)
    End Sub

End Class
