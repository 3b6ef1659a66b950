Imports System.IO
Imports dao
Imports VTBase80
Imports VTBase80.CPatternBase
Imports VTDataStoreAPI80
Imports VTUtility80

''' <summary>
''' The store of the patterns found: per symbol and timeframe (CPatternResult, found by
''' CResultSymbolMgr.MakeKey) its results, oldest end date first, and per finder the last bar
''' analysed and when. The symbols asked for are kept in memory (the cache); unless MemoryDatabase
''' is set, each is also kept in the results database AppPath\Database\PatternResults.otd (made
''' when missing), one row per symbol and timeframe, and read from there when it is first asked for
''' after ResetCache.
''' </summary>
Friend Class CPatternResults

    Private Const DB_RESULTS As String = "Database\PatternResults.otd"
    Private Const RESULTS_TABLE As String = "PatternResults"
    Private Const INDEX_PK As String = "PrimaryKey"
    Private Const DATA_VERSION As Integer = 1

    Private moDB As Database
    Private ReadOnly mcolSymbols As New List(Of CPatternResult)
    Private ReadOnly mcolIndex As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private mbAllLoaded As Boolean
    Private mbMemoryDatabase As Boolean
    Private mnSymbolIndex As Integer = -1
    Private mnNumPatterns As Integer

    Public Sub Dispose()
        If moDB IsNot Nothing Then
            moDB.Close()
            moDB = Nothing
        End If
        ResetCache()
    End Sub

    ''' <summary>True: results are kept in memory only, never in the results database.</summary>
    Public Property MemoryDatabase() As Boolean
        Get
            Return mbMemoryDatabase
        End Get
        Set(ByVal Value As Boolean)
            mbMemoryDatabase = Value
        End Set
    End Property

    ''' <summary>The number of enabled finders, the room a new symbol's statistics start with.</summary>
    Public Property NumPatterns() As Integer
        Get
            Return mnNumPatterns
        End Get
        Set(ByVal Value As Integer)
            mnNumPatterns = Math.Max(Value, 0)
        End Set
    End Property

    ''' <summary>The symbol being analysed (its index from GetSymbolIndex).</summary>
    Public Property SymbolIndex() As Integer
        Get
            Return mnSymbolIndex
        End Get
        Set(ByVal Value As Integer)
            mnSymbolIndex = Value
        End Set
    End Property

    ''' <summary>Forgets every symbol held in memory; those in the results database are read again when asked for.</summary>
    Public Sub ResetCache()
        mcolSymbols.Clear()
        mcolIndex.Clear()
        mbAllLoaded = False
        mnSymbolIndex = -1
    End Sub

    ''' <summary>
    ''' The index of a symbol and timeframe in the cache; it is read from the results database, or
    ''' made empty, when the cache does not hold it yet.
    ''' </summary>
    Public Function GetSymbolIndex(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim sKey As String = CResultSymbolMgr.MakeKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
        Dim oResult As CPatternResult = Nothing
        Dim nIndex As Integer

        If mcolIndex.TryGetValue(sKey, nIndex) Then Return nIndex

        If Not mbMemoryDatabase Then oResult = ReadSymbol(sKey)
        If oResult Is Nothing Then
            oResult = New CPatternResult(mcolSymbols.Count, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, Nothing, mnNumPatterns)
        End If
        Return AddToCache(sKey, oResult)
    End Function

    Private Function AddToCache(ByVal sKey As String, ByVal oResult As CPatternResult) As Integer
        mcolIndex(sKey) = mcolSymbols.Count
        mcolSymbols.Add(oResult)
        Return mcolSymbols.Count - 1
    End Function

    Private Function SymbolOf(ByVal oDP As CNSDPBase) As CPatternResult
        Return mcolSymbols(GetSymbolIndex(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression))
    End Function

    Private Shared Function KeyOf(ByVal oResult As CPatternResult) As String
        Return CResultSymbolMgr.MakeKey(oResult.Symbol, oResult.Country, oResult.Exchange, oResult.SymbolType, oResult.Periodicity, oResult.Compression)
    End Function

#Region "Results"
    ''' <summary>The results of one finder (by UniqueID) for the data's symbol and timeframe.</summary>
    Public Function LoadResults(ByVal sPatternName As String, ByVal oDP As CNSDPBase) As TypePatternResult()
        Dim atResults() As TypePatternResult = SymbolOf(oDP).Results

        If atResults Is Nothing Then Return New TypePatternResult() {}
        Return atResults.Where(Function(t) StrComp(t.sPatternName, sPatternName, CompareMethod.Text) = 0).ToArray()
    End Function

    ''' <summary>
    ''' The results for the data's symbol and timeframe that end from dStartDate through dEndDate
    ''' with at least the strength nStrength, oldest end date first.
    ''' </summary>
    Public Function LoadResults(ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nStrength As enuPatternPower, ByVal oDP As CNSDPBase) As TypePatternResult()
        Dim atResults() As TypePatternResult = SymbolOf(oDP).Results

        If atResults Is Nothing Then Return New TypePatternResult() {}
        Return atResults.Where(Function(t) t.dEndDate >= dStartDate AndAlso t.dEndDate <= dEndDate AndAlso t.nStrength >= nStrength).ToArray()
    End Function

    ''' <summary>
    ''' Every stored result of the timeframe (all symbols) with the description sPatternDesc (any
    ''' when empty), at least the strength nStrength and of the type nType: one entry a result in the
    ''' arrays, and one CPatternResult a symbol holding its matching results in rLastAnalysis.
    ''' Returns the number of results.
    ''' </summary>
    Public Function LoadResults(ByVal sPatternDesc As String, ByVal nStrength As enuPatternPower, ByVal nType As enuPatternType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, _
                                ByRef adStartDate() As Date, ByRef adEndDate() As Date, ByRef asKeys() As String, ByRef rLastAnalysis As ArrayList) As Integer
        Dim colFound As New List(Of KeyValuePair(Of CPatternResult, TypePatternResult))
        Dim atMatching() As TypePatternResult

        LoadAllSymbols()
        rLastAnalysis = New ArrayList
        For Each oSymbol As CPatternResult In mcolSymbols
            If oSymbol.Periodicity <> nPeriodicity OrElse oSymbol.Compression <> nCompression OrElse oSymbol.Results Is Nothing Then Continue For
            atMatching = oSymbol.Results.Where(Function(t) (String.IsNullOrEmpty(sPatternDesc) OrElse t.sDescription = sPatternDesc) AndAlso t.nStrength >= nStrength AndAlso t.nType = nType).ToArray()
            If atMatching.Length = 0 Then Continue For
            rLastAnalysis.Add(New CPatternResult(oSymbol.SymbolIndex, oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, oSymbol.Periodicity, oSymbol.Compression, atMatching, mnNumPatterns))
            For Each tResult As TypePatternResult In atMatching
                colFound.Add(New KeyValuePair(Of CPatternResult, TypePatternResult)(oSymbol, tResult))
            Next
        Next

        asSymbol = colFound.Select(Function(o) o.Key.Symbol).ToArray()
        asCountry = colFound.Select(Function(o) o.Key.Country).ToArray()
        asExchange = colFound.Select(Function(o) o.Key.Exchange).ToArray()
        anSymbolType = colFound.Select(Function(o) o.Key.SymbolType).ToArray()
        adStartDate = colFound.Select(Function(o) o.Value.dStartDate).ToArray()
        adEndDate = colFound.Select(Function(o) o.Value.dEndDate).ToArray()
        asKeys = colFound.Select(Function(o) o.Value.sPatternKey).ToArray()
        Return colFound.Count
    End Function

    ''' <summary>Drops one finder's results for the data's symbol and timeframe (stored with the next SaveResults).</summary>
    Public Sub DeleteResultsByPattern(ByVal sPatternName As String, ByVal oDP As CNSDPBase)
        Dim oSymbol As CPatternResult = SymbolOf(oDP)

        If oSymbol.Results Is Nothing Then Exit Sub
        oSymbol.Results = oSymbol.Results.Where(Function(t) StrComp(t.sPatternName, sPatternName, CompareMethod.Text) <> 0).ToArray()
    End Sub

    ''' <summary>
    ''' Adds the results of an analysis to the symbol and timeframe's (ordered by end date, strength
    ''' and start date) and stores them with the finders' statistics.
    ''' </summary>
    Public Sub SaveResults(ByVal atResults() As TypePatternResult, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim oSymbol As CPatternResult = mcolSymbols(GetSymbolIndex(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression))
        Dim atAll() As TypePatternResult

        atAll = If(oSymbol.Results, New TypePatternResult() {}).Concat(If(atResults, New TypePatternResult() {})).ToArray()
        Array.Sort(atAll, New CResultsComparer)
        oSymbol.Results = atAll
        WriteSymbol(oSymbol)
    End Sub

    ''' <summary>Drops the results of a symbol in every timeframe.</summary>
    Public Sub DeleteResultsBySymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        For Each oSymbol As CPatternResult In SymbolsOf(sSymbol, sCountry, sExchange, nSymbolType)
            oSymbol.Results = Nothing
            WriteSymbol(oSymbol)
        Next
    End Sub

    Private Function SymbolsOf(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of CPatternResult)
        LoadAllSymbols()
        Return mcolSymbols.Where(Function(o) StrComp(o.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso StrComp(o.Country, sCountry, CompareMethod.Text) = 0 AndAlso _
                                            StrComp(o.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso o.SymbolType = nSymbolType).ToList()
    End Function
#End Region

#Region "Statistics"
    Public Sub SaveAnalysisStats(ByVal sPatternName As String, ByVal dLastBarDate As Date, ByVal dAnalysisDate As Date, ByVal bMemoryDatabase As Boolean, ByVal oDP As CNSDPBase)
        SymbolOf(oDP).SaveAnalysisStats(sPatternName, dLastBarDate, dAnalysisDate)
    End Sub

    ''' <summary>
    ''' The last bar a finder analysed for the symbol and timeframe of sDPKey, and when; False (both
    ''' dates Date.MinValue) when it has not analysed it.
    ''' </summary>
    Public Function GetStatInfo(ByVal sPatternName As String, ByRef dLastBarDate As Date, ByRef dAnalysisDate As Date, ByVal bMemoryDatabase As Boolean, ByVal sDPKey As String) As Boolean
        Dim nIndex As Integer

        If mcolIndex.TryGetValue(sDPKey, nIndex) Then
            Return mcolSymbols(nIndex).GetStatInfo(sPatternName, dLastBarDate, dAnalysisDate)
        End If
        dLastBarDate = Date.MinValue
        dAnalysisDate = Date.MinValue
        Return False
    End Function

    ''' <summary>Forgets what every finder analysed of a symbol, in every timeframe: the next analysis scans it anew.</summary>
    Public Sub DeleteSymbolStat(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        For Each oSymbol As CPatternResult In SymbolsOf(sSymbol, sCountry, sExchange, nSymbolType)
            For Each oStat As CPatternStatistic In oSymbol.Statistics.Cast(Of CPatternStatistic).ToList()
                oSymbol.DeleteStat(oStat.PatternName)
            Next
            WriteSymbol(oSymbol)
        Next
    End Sub
#End Region

#Region "Results database"
    ''' <summary>The results database, opened (and made when missing) on first use; Nothing for a memory database.</summary>
    Private Function ResultsDB() As Database
        Dim sFile As String

        If mbMemoryDatabase Then Return Nothing
        If moDB IsNot Nothing Then Return moDB

        sFile = AppPath() & "\" & DB_RESULTS
        If File.Exists(sFile) Then
            moDB = goDBEngine.OpenDatabase(sFile, False, False)
        Else
            Directory.CreateDirectory(AppPath() & "\Database")
            moDB = goDBEngine.CreateDatabase(sFile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            moDB.Execute("CREATE TABLE [" & RESULTS_TABLE & "] ([SymbolKey] TEXT(255), [Symbol] TEXT(50), [Country] TEXT(10), [Exchange] TEXT(50), [SymbolType] SHORT, [Periodicity] SHORT, [Compression] SHORT, [Data] LONGBINARY)")
            moDB.Execute("CREATE UNIQUE INDEX [" & INDEX_PK & "] ON [" & RESULTS_TABLE & "] ([SymbolKey])")
        End If
        Return moDB
    End Function

    Private Function OpenTable() As Recordset
        Dim oRecordset As Recordset = ResultsDB().OpenRecordset(RESULTS_TABLE, RecordsetTypeEnum.dbOpenTable)
        oRecordset.Index = INDEX_PK
        Return oRecordset
    End Function

    Private Function ReadSymbol(ByVal sKey As String) As CPatternResult
        Dim oRecordset As Recordset = OpenTable()
        Dim oResult As CPatternResult = Nothing

        oRecordset.Seek("=", sKey)
        If Not oRecordset.NoMatch Then oResult = FromRow(oRecordset, mcolSymbols.Count)
        oRecordset.Close()
        Return oResult
    End Function

    ''' <summary>Reads every symbol of the results database that the cache does not hold yet.</summary>
    Private Sub LoadAllSymbols()
        Dim oRecordset As Recordset

        If mbMemoryDatabase OrElse mbAllLoaded Then Exit Sub
        oRecordset = OpenTable()
        Do While Not oRecordset.EOF
            If Not mcolIndex.ContainsKey(CStr(oRecordset.Fields("SymbolKey").Value)) Then
                AddToCache(CStr(oRecordset.Fields("SymbolKey").Value), FromRow(oRecordset, mcolSymbols.Count))
            End If
            oRecordset.MoveNext()
        Loop
        oRecordset.Close()
        mbAllLoaded = True
    End Sub

    Private Sub WriteSymbol(ByVal oSymbol As CPatternResult)
        Dim oRecordset As Recordset
        Dim sKey As String = KeyOf(oSymbol)

        If mbMemoryDatabase Then Exit Sub
        oRecordset = OpenTable()
        oRecordset.Seek("=", sKey)
        If oRecordset.NoMatch Then
            oRecordset.AddNew()
            oRecordset.Fields("SymbolKey").Value = sKey
            oRecordset.Fields("Symbol").Value = oSymbol.Symbol
            oRecordset.Fields("Country").Value = oSymbol.Country
            oRecordset.Fields("Exchange").Value = oSymbol.Exchange
            oRecordset.Fields("SymbolType").Value = CShort(oSymbol.SymbolType)
            oRecordset.Fields("Periodicity").Value = CShort(oSymbol.Periodicity)
            oRecordset.Fields("Compression").Value = oSymbol.Compression
        Else
            oRecordset.Edit()
        End If
        oRecordset.Fields("Data").Value = ToBytes(oSymbol)
        oRecordset.Update()
        oRecordset.Close()
    End Sub

    ''' <summary>Results, then statistics, of a symbol as bytes (the Data field).</summary>
    Private Shared Function ToBytes(ByVal oSymbol As CPatternResult) As Byte()
        Dim atResults() As TypePatternResult = If(oSymbol.Results, New TypePatternResult() {})
        Dim colStats As List(Of CPatternStatistic) = oSymbol.Statistics.Cast(Of CPatternStatistic).ToList()

        Using oStream As New MemoryStream, oWriter As New BinaryWriter(oStream)
            oWriter.Write(DATA_VERSION)
            oWriter.Write(atResults.Length)
            For Each tResult As TypePatternResult In atResults
                oWriter.Write(If(tResult.sPatternName, ""))
                oWriter.Write(If(tResult.sDescription, ""))
                oWriter.Write(If(tResult.sPatternKey, ""))
                oWriter.Write(tResult.dStartDate.ToBinary())
                oWriter.Write(tResult.dEndDate.ToBinary())
                oWriter.Write(tResult.dFormDate.ToBinary())
                oWriter.Write(CInt(tResult.nDirection))
                oWriter.Write(CInt(tResult.nType))
                oWriter.Write(CInt(tResult.nTerm))
                oWriter.Write(CInt(tResult.nStrength))
                oWriter.Write(tResult.fProfit)
                oWriter.Write(tResult.fAPR)
                oWriter.Write(tResult.fWDD)
                oWriter.Write(tResult.nBarsInTrade)
                If tResult.afMeasurements Is Nothing Then
                    oWriter.Write(-1)
                Else
                    oWriter.Write(tResult.afMeasurements.Length)
                    For Each fValue As Single In tResult.afMeasurements
                        oWriter.Write(fValue)
                    Next
                End If
            Next
            oWriter.Write(colStats.Count)
            For Each oStat As CPatternStatistic In colStats
                oWriter.Write(oStat.PatternName)
                oWriter.Write(oStat.LastBarDate.ToBinary())
                oWriter.Write(oStat.LastAnalyzed.ToBinary())
            Next
            oWriter.Flush()
            Return oStream.ToArray()
        End Using
    End Function

    Private Function FromRow(ByVal oRecordset As Recordset, ByVal nSymbolIndex As Integer) As CPatternResult
        Dim atResults() As TypePatternResult
        Dim oResult As CPatternResult
        Dim nCount As Integer

        Using oReader As New BinaryReader(New MemoryStream(CType(oRecordset.Fields("Data").Value, Byte())))
            If oReader.ReadInt32() <> DATA_VERSION Then Throw New InvalidDataException(TL("The pattern results of %1 are not in a form this program reads.", CStr(oRecordset.Fields("SymbolKey").Value)))
            ReDim atResults(oReader.ReadInt32() - 1)
            For nIndex As Integer = 0 To atResults.Length - 1
                With atResults(nIndex)
                    .sPatternName = oReader.ReadString()
                    .sDescription = oReader.ReadString()
                    .sPatternKey = oReader.ReadString()
                    .dStartDate = Date.FromBinary(oReader.ReadInt64())
                    .dEndDate = Date.FromBinary(oReader.ReadInt64())
                    .dFormDate = Date.FromBinary(oReader.ReadInt64())
                    .nDirection = CType(oReader.ReadInt32(), enuSignalSign)
                    .nType = CType(oReader.ReadInt32(), enuPatternType)
                    .nTerm = CType(oReader.ReadInt32(), enuTerm)
                    .nStrength = CType(oReader.ReadInt32(), enuPatternPower)
                    .fProfit = oReader.ReadSingle()
                    .fAPR = oReader.ReadSingle()
                    .fWDD = oReader.ReadSingle()
                    .nBarsInTrade = oReader.ReadInt32()
                    nCount = oReader.ReadInt32()
                    If nCount >= 0 Then
                        ReDim .afMeasurements(nCount - 1)
                        For nValue As Integer = 0 To nCount - 1
                            .afMeasurements(nValue) = oReader.ReadSingle()
                        Next
                    End If
                End With
            Next
            oResult = New CPatternResult(nSymbolIndex, CStr(oRecordset.Fields("Symbol").Value), CStr(oRecordset.Fields("Country").Value), CStr(oRecordset.Fields("Exchange").Value), _
                                         CType(CInt(oRecordset.Fields("SymbolType").Value), enuSymbolType), CType(CInt(oRecordset.Fields("Periodicity").Value), enuPeriodicity), _
                                         CShort(oRecordset.Fields("Compression").Value), atResults, mnNumPatterns)
            nCount = oReader.ReadInt32()
            For nStat As Integer = 1 To nCount
                oResult.SaveAnalysisStats(oReader.ReadString(), Date.FromBinary(oReader.ReadInt64()), Date.FromBinary(oReader.ReadInt64()))
            Next
        End Using
        Return oResult
    End Function
#End Region

End Class
