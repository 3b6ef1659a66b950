Option Strict Off
Option Explicit On

Imports VTUtility80.modDBUtils
Imports dao

''' <summary>
''' The results database (AppPath\Results\&lt;profile&gt;.otr) that the results, orders and symbol
''' managers share through goDBResults. A new file gets the tables every results database starts
''' with: SymbolInfo (one SymbolIndex per symbol and time frame) and ConditionInfo (one
''' ConditionIndex per order condition), with the indexes and stored queries their managers use.
''' </summary>
Public Module modResultsDB

    Private moDBResults As Database

    ''' <summary>
    ''' Nothing until a results manager has opened the profile's results database.
    ''' </summary>
    Public Function goDBResults() As Database
        Return moDBResults
    End Function

    ''' <summary>
    ''' Makes the database at sResultsPath the shared one. The one already open stays when it is the
    ''' same file; another one is closed first.
    ''' </summary>
    Friend Sub OpenResultsDB(ByVal sResultsPath As String)
        If Not moDBResults Is Nothing Then
            If String.Compare(moDBResults.Name, sResultsPath, StringComparison.OrdinalIgnoreCase) = 0 Then Exit Sub
            moDBResults.Close()
            moDBResults = Nothing
        End If

        If System.IO.File.Exists(sResultsPath) Then
            moDBResults = goDBEngine.OpenDatabase(sResultsPath)
        Else
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(sResultsPath)))
            moDBResults = goDBEngine.CreateDatabase(sResultsPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            CreateResultsTables(moDBResults)
        End If
    End Sub

    Private Sub CreateResultsTables(ByVal oDB As Database)
        oDB.Execute("CREATE TABLE [SymbolInfo] ([SymbolIndex] COUNTER PRIMARY KEY, [Symbol] TEXT(255) NOT NULL, " & _
                    "[Country] TEXT(255) NOT NULL, [Exchange] TEXT(255) NOT NULL, [SymbolType] INT NOT NULL, " & _
                    "[Periodicity] INT NOT NULL, [Compression] INT NOT NULL)")
        oDB.Execute("CREATE UNIQUE INDEX [SymbolInfo_SEEK_RESULTS] ON [SymbolInfo] ([Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression])")
        oDB.CreateQueryDef("SymbolInfo_INSERT_SYMBOL", _
                           "PARAMETERS [parSymbol] Text, [parCountry] Text, [parExchange] Text, [parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int; " & _
                           "INSERT INTO [SymbolInfo] ([Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression]) " & _
                           "VALUES ([parSymbol], [parCountry], [parExchange], [parSymbolType], [parPeriodicity], [parCompression]);")

        oDB.Execute("CREATE TABLE [ConditionInfo] ([ConditionIndex] COUNTER PRIMARY KEY, [Condition] TEXT(255) NOT NULL)")
        oDB.Execute("CREATE UNIQUE INDEX [ConditionInfo_SEEK_CONDITIONS] ON [ConditionInfo] ([Condition])")
        oDB.Execute("CREATE UNIQUE INDEX [ConditionInfo_SEEK_INDEX] ON [ConditionInfo] ([ConditionIndex])")
        oDB.CreateQueryDef("ConditionInfo_INSERT_CONDITION", _
                           "PARAMETERS [parCondition] Text; INSERT INTO [ConditionInfo] ([Condition]) VALUES ([parCondition]);")
        oDB.CreateQueryDef("ConditionInfo_DELETE_CONDITION", _
                           "PARAMETERS [parCondition] Text; DELETE FROM [ConditionInfo] WHERE [Condition] = [parCondition];")
    End Sub

End Module
