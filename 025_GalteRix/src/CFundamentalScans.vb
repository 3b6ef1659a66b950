Option Strict Off
Option Explicit On

''' <summary>
''' The data (fundamental) side of the scans, over the US stock symbols database: its fields
''' (table FundamentalCriteria: Abbreviation, the Symbols column; Name; Description), the
''' industry classification (IndustryGroups: one-digit sectors, two-digit groups, three-digit
''' sub-groups), the ETF families and categories, and SQL rules checked and applied.
''' </summary>
Public Class CFundamentalScans

    Private Function Database() As CClientDatabase
        Return goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeStock)
    End Function

    ''' <summary>
    ''' The fields, each with its 101 percentile points (0% to 100%) over the symbols that have a
    ''' value, which percentage rules turn into values.
    ''' </summary>
    Public Function GetFields(ByRef atFields() As TypeOmniField) As Integer
        Dim oDB As CClientDatabase = Database()
        atFields = New TypeOmniField() {}
        If oDB Is Nothing Then Return 0
        Dim oTable As DataTable = oDB.GetDataTable("SELECT * FROM [FundamentalCriteria] ORDER BY [Abbreviation]", "FundamentalCriteria")
        ReDim atFields(oTable.Rows.Count - 1)
        For i As Integer = 0 To oTable.Rows.Count - 1
            With atFields(i)
                .sAbbreviation = CStr(oTable.Rows(i)("Abbreviation"))
                .sName = CStr(If(IsDBNull(oTable.Rows(i)("Name")), .sAbbreviation, oTable.Rows(i)("Name")))
                .sDescription = CStr(If(IsDBNull(oTable.Rows(i)("Description")), "", oTable.Rows(i)("Description")))
                .adPointValues = PercentilePoints(oDB, .sAbbreviation)
            End With
        Next
        Return atFields.Length
    End Function

    Private Function PercentilePoints(ByVal oDB As CClientDatabase, ByVal sField As String) As Double()
        Dim adPoints(100) As Double
        If Not oDB.FieldExists("Symbols", sField) Then Return adPoints
        Dim oTable As DataTable = oDB.GetDataTable("SELECT [" & sField & "] FROM [Symbols] WHERE [" & sField & "] IS NOT NULL ORDER BY [" & sField & "]", "Values")
        Dim n As Integer = oTable.Rows.Count
        If n = 0 Then Return adPoints
        For nPct As Integer = 0 To 100
            adPoints(nPct) = CDbl(oTable.Rows(CInt(Math.Round((n - 1) * nPct / 100.0)))(0))
        Next
        Return adPoints
    End Function

    Public Function GetSectors(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer
        Return ReadIdNames("SELECT [GroupId], [GroupName] FROM [IndustryGroups] WHERE [GroupId] < 10 ORDER BY [GroupId]", anIDs, asNames)
    End Function

    Public Function GetGroups(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer
        Return ReadIdNames("SELECT [GroupId], [GroupName] FROM [IndustryGroups] WHERE [GroupId] >= 10 AND [GroupId] < 100 ORDER BY [GroupId]", anIDs, asNames)
    End Function

    Public Function GetSubGroups(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer
        Return ReadIdNames("SELECT [GroupId], [GroupName] FROM [IndustryGroups] WHERE [GroupId] >= 100 ORDER BY [GroupId]", anIDs, asNames)
    End Function

    Public Function GetETFFamilies(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer
        Return ReadIdNames("SELECT [FamilyID], [FamilyName] FROM [Family] ORDER BY [FamilyName]", anIDs, asNames)
    End Function

    Public Function GetETFCategories(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer
        Return ReadIdNames("SELECT [CategoryID], [CategoryName] FROM [Category] ORDER BY [CategoryName]", anIDs, asNames)
    End Function

    Private Function ReadIdNames(ByVal sSQL As String, ByRef anIDs() As Integer, ByRef asNames() As String) As Integer
        Dim oDB As CClientDatabase = Database()
        anIDs = New Integer() {}
        asNames = New String() {}
        If oDB Is Nothing Then Return 0
        Dim oTable As DataTable = oDB.GetDataTable(sSQL, "Names")
        ReDim anIDs(oTable.Rows.Count - 1)
        ReDim asNames(oTable.Rows.Count - 1)
        For i As Integer = 0 To oTable.Rows.Count - 1
            anIDs(i) = CInt(oTable.Rows(i)(0))
            asNames(i) = CStr(oTable.Rows(i)(1))
        Next
        Return anIDs.Length
    End Function

    ''' <summary>
    ''' Checks a data rule against the symbols database: its SQL must run (a field rule's field
    ''' must exist). A rule that fails adds its error to sErrors.
    ''' </summary>
    Public Function ParseScript(ByVal oRule As CCriteriaRule, ByRef sErrors As String) As Boolean
        Dim oDB As CClientDatabase = Database()
        If oRule.CriteriaRuleType = enuCriteriaRuleType.enuBlank Then Return True
        Try
            If oDB Is Nothing Then Throw New CNSException(enuNSError.enuNotInitialized, TL("OmniData is not installed."))
            If oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalField Then
                If Not oDB.FieldExists("Symbols", oRule.FieldShortName) Then Throw New CNSException(enuNSError.enuParsingError, TL("Unknown field %1.", oRule.FieldShortName))
            Else
                oDB.ExecuteScalar("SELECT Count(*) FROM [Symbols] WHERE " & oRule.SQLText)
            End If
            Return True
        Catch ex As Exception
            sErrors = If(sErrors, "") & String.Format("{0}: {1}", oRule.RuleText, ex.Message) & vbCrLf
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies a data rule to the symbols still in a technical scan (keyed by symbol): those the
    ''' rule's SQL, joined to the start lists' (sConcatSQLText), doesn't select move to
    ''' oSymbolsFailed. The rule's count is what remains.
    ''' </summary>
    Public Sub Evaluate2(ByVal sConcatSQLText As String, ByVal nCount As Integer, ByVal oRule As CCriteriaRule, ByVal colSymbols As SortedList, ByVal colSymbolsFailed As SortedList)
        Dim oDB As CClientDatabase = Database()
        Dim colPassed As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim oTable As DataTable = oDB.GetDataTable("SELECT [Symbol] FROM [Symbols] WHERE (" & sConcatSQLText & ") AND (" & oRule.SQLText & ")", "Symbols")
        For Each oRow As DataRow In oTable.Rows
            colPassed.Add(CStr(oRow(0)))
        Next
        Dim asFailed As New List(Of String)
        For Each sSymbol As String In colSymbols.Keys
            If Not colPassed.Contains(sSymbol) Then asFailed.Add(sSymbol)
        Next
        For Each sSymbol As String In asFailed
            If Not colSymbolsFailed.Contains(sSymbol) Then colSymbolsFailed.Add(sSymbol, colSymbols(sSymbol))
            colSymbols.Remove(sSymbol)
        Next
        oRule.SymbolCount = colSymbols.Count
    End Sub

End Class
