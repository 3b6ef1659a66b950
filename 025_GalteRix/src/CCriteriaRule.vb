' Holds one scan rule, the ordered rules of a list, and the process-wide library of rules saved
' under a name. A rule's type decides which fields matter: formula types keep their formula in
' RuleText, while bare-field and range types keep a field, its bounds and the SQL and text
' generated from them. Script writes a rule as one CriteriaRule XML element. The library reads
' such elements back through CreateCriteriaRuleFromXML when it loads the CriteriaLibrary table,
' and it stores Script when it saves a rule. LoadCriteriaLibrary must run before AddSavedRule can
' reach the database, because it is what records the database path.
Option Strict Off
Option Explicit On

Imports System.Xml

''' <summary>
''' One rule of an OmniScan list: a fundamental SQL formula, a technical formula (a script the
''' scan compiles), a range of a fundamental field, or a bare field (a sort criterion). Script is
''' the rule as the list's OmniScript stores it; CSymbolListManager.CreateCriteriaRuleFromXML reads
''' it back.
''' </summary>
Public Class CCriteriaRule

    Private msName As String = ""
    ''' <summary>
    ''' Starts as enuBlank, so a rule built with only a name counts as blank (IsBlankRule) until its
    ''' type is set.
    ''' </summary>
    Private mnType As enuCriteriaRuleType = enuCriteriaRuleType.enuBlank
    ''' <summary>
    ''' Holds the formula for formula types, the field's short name for a bare field, and a readable
    ''' summary for a range. Script writes it only for the two formula types.
    ''' </summary>
    Private msRuleText As String = ""
    ''' <summary>
    ''' The SQL condition generated for field and range rules. Script never writes it.
    ''' </summary>
    Private msSQLText As String = ""
    Private msDescription As String = ""
    Private msSymbol As String = ""
    Private msFieldShortName As String = ""
    Private msFieldDisplayName As String = ""
    ''' <summary>
    ''' Only the bound or bounds that the range type uses carry meaning; the other one stays 0
    ''' unless it is set through its property.
    ''' </summary>
    Private mdecLowerValue As Decimal
    Private mdecUpperValue As Decimal
    Private mbUsePercent As Boolean
    ''' <summary>
    ''' CopyTo leaves this value alone, so a copied rule keeps its own count.
    ''' </summary>
    Private mnSymbolCount As Integer
    ''' <summary>
    ''' Defaults to end-of-day with compression 1. Script writes the timeframe and the session
    ''' settings only for technical formulas.
    ''' </summary>
    Private moTimeframe As CPeriod = New CPeriod(enuPeriodicity.enuPeriodicityEOD, 1)
    Private mnTradingSession As enuTradingSession = enuTradingSession.enuTSRegularHours
    Private mbUseCurrentSessionOnly As Boolean

    ''' <summary>A rule with only its name; its type and texts are set afterwards.</summary>
    Public Sub New(ByVal sName As String)
        msName = sName
    End Sub

    ''' <summary>A bare fundamental field (a sort criterion).</summary>
    Public Sub New(ByVal sFieldShortName As String, ByVal sFieldDisplayName As String)
        msFieldShortName = sFieldShortName
        msFieldDisplayName = sFieldDisplayName
        mnType = enuCriteriaRuleType.enuFundamentalField
        ' For example, field PE gives the rule text "PE" and the SQL "[PE] IS NOT NULL", so the
        ' rule keeps every symbol that has a value for the field.
        msRuleText = sFieldShortName
        msSQLText = "[" & sFieldShortName & "] IS NOT NULL"
    End Sub

    ''' <summary>A field between two values.</summary>
    Public Sub New(ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decUpperValue As Decimal, ByVal decLowerValue As Decimal, ByVal bUsePercent As Boolean)
        ' The arguments come upper value first, then lower value.
        msFieldShortName = sFieldShortName
        msFieldDisplayName = sFieldDisplayName
        mdecUpperValue = decUpperValue
        mdecLowerValue = decLowerValue
        mbUsePercent = bUsePercent
        mnType = enuCriteriaRuleType.enuFundamentalRangeBoth
        BuildRangeTexts()
    End Sub

    ''' <summary>A field at most (bUpper) or at least the value.</summary>
    Public Sub New(ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decValue As Decimal, ByVal bUpper As Boolean, ByVal bUsePercent As Boolean)
        msFieldShortName = sFieldShortName
        msFieldDisplayName = sFieldDisplayName
        mbUsePercent = bUsePercent
        ' The bound that isn't given stays 0, and the texts of this type never use it.
        If bUpper Then
            mdecUpperValue = decValue
            mnType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly
        Else
            mdecLowerValue = decValue
            mnType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly
        End If
        BuildRangeTexts()
    End Sub

    ''' <summary>The SQL and the text of a range rule, as UpdateRule_Range writes them.</summary>
    Private Sub BuildRangeTexts()
        ' The percent sign goes only into the readable text; the SQL compares the raw numbers in
        ' both cases.
        Dim sPct As String = If(mbUsePercent, "%", "")
        ' Any type other than the three range types leaves both texts as they were.
        Select Case mnType
            Case enuCriteriaRuleType.enuFundamentalRangeBoth
                ' Example: field PE shown as P/E, with lower 5 and upper 20, gives the SQL "[PE]
                ' >= 5 AND [PE] <= 20 AND [PE] IS NOT NULL" and the text "P/E 5 To 20", or "P/E 5%
                ' To 20%" with percent. The SQL numbers pass through NumericToUS, while the text
                ' formats the decimals with String.Format and the current culture.
                msSQLText = String.Format("[{0}] >= {1} AND [{0}] <= {2} AND [{0}] IS NOT NULL", msFieldShortName, NumericToUS(mdecLowerValue), NumericToUS(mdecUpperValue))
                msRuleText = String.Format("{0} {1}{3} To {2}{3}", msFieldDisplayName, mdecLowerValue, mdecUpperValue, sPct)
            Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                msSQLText = String.Format("[{0}] >= {1} AND [{0}] IS NOT NULL", msFieldShortName, NumericToUS(mdecLowerValue))
                msRuleText = String.Format("{0} >= {1}{2}", msFieldDisplayName, mdecLowerValue, sPct)
            Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                msSQLText = String.Format("[{0}] <= {1} AND [{0}] IS NOT NULL", msFieldShortName, NumericToUS(mdecUpperValue))
                msRuleText = String.Format("{0} <= {1}{2}", msFieldDisplayName, mdecUpperValue, sPct)
        End Select
    End Sub

    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    Public Property CriteriaRuleType() As enuCriteriaRuleType
        Get
            Return mnType
        End Get
        Set(ByVal Value As enuCriteriaRuleType)
            mnType = Value
        End Set
    End Property

    Public ReadOnly Property IsBlankRule() As Boolean
        Get
            Return mnType = enuCriteriaRuleType.enuBlank
        End Get
    End Property

    Public Property RuleText() As String
        Get
            Return msRuleText
        End Get
        Set(ByVal Value As String)
            msRuleText = Value
        End Set
    End Property

    Public Property SQLText() As String
        Get
            Return msSQLText
        End Get
        Set(ByVal Value As String)
            msSQLText = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    ''' <summary>The anchor symbol the rule is evaluated on instead of the scanned one ($SECTOR...).</summary>
    Public Property Symbol() As String
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            ' Nothing is stored as "", so Script always has a string to write for the symbol
            ' attribute.
            msSymbol = If(Value, "")
        End Set
    End Property

    Public Property FieldShortName() As String
        Get
            Return msFieldShortName
        End Get
        Set(ByVal Value As String)
            msFieldShortName = Value
        End Set
    End Property

    Public Property FieldDisplayName() As String
        Get
            Return msFieldDisplayName
        End Get
        Set(ByVal Value As String)
            msFieldDisplayName = Value
        End Set
    End Property

    Public Property LowerValue() As Decimal
        Get
            Return mdecLowerValue
        End Get
        Set(ByVal Value As Decimal)
            mdecLowerValue = Value
        End Set
    End Property

    Public Property UpperValue() As Decimal
        Get
            Return mdecUpperValue
        End Get
        Set(ByVal Value As Decimal)
            mdecUpperValue = Value
        End Set
    End Property

    ''' <summary>True when the range's values are percentiles of the field, not values.</summary>
    Public ReadOnly Property IsUsingPercentage() As Boolean
        Get
            Return mbUsePercent
        End Get
    End Property

    ''' <summary>How many symbols passed this rule (and the rules before it) at the last scan.</summary>
    Public Property SymbolCount() As Integer
        Get
            Return mnSymbolCount
        End Get
        Set(ByVal Value As Integer)
            mnSymbolCount = Value
        End Set
    End Property

    Public Property Timeframe() As CPeriod
        Get
            Return moTimeframe
        End Get
        Set(ByVal Value As CPeriod)
            moTimeframe = Value
        End Set
    End Property

    Public Property TradingSession() As enuTradingSession
        Get
            Return mnTradingSession
        End Get
        Set(ByVal Value As enuTradingSession)
            mnTradingSession = Value
        End Set
    End Property

    Public Property UseCurrentSessionOnly() As Boolean
        Get
            Return mbUseCurrentSessionOnly
        End Get
        Set(ByVal Value As Boolean)
            mbUseCurrentSessionOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' The rule as a CriteriaRule element of the OmniScript: its type number and the attributes
    ''' CreateCriteriaRuleFromXML reads, the formula as its text.
    ''' </summary>
    Public ReadOnly Property Script() As String
        Get
            ' WriteStartDocument is never called, so the result is the bare element with no XML
            ' declaration, ready to be stored in a table column.
            Dim oText As New IO.StringWriter
            Using oWriter As New XmlTextWriter(oText)
                oWriter.WriteStartElement("CriteriaRule")
                ' The type is written as its integer value, not its enum name.
                oWriter.WriteAttributeString("type", CInt(mnType).ToString())
                oWriter.WriteAttributeString("name", msName)
                oWriter.WriteAttributeString("desc", msDescription)
                oWriter.WriteAttributeString("symbol", msSymbol)
                ' The symbol count from the last scan is saved along with the definition.
                oWriter.WriteAttributeString("count", NumericToUS(mnSymbolCount))
                Select Case mnType
                    ' Formula types store the formula as the element's text. The writer escapes
                    ' it, for example turning < into &lt;.
                    Case enuCriteriaRuleType.enuFundamentalFormula, enuCriteriaRuleType.enuTechnicalFormula
                        If mnType = enuCriteriaRuleType.enuTechnicalFormula Then
                            oWriter.WriteAttributeString("periodicity", NumericToUS(CInt(moTimeframe.Periodicity)))
                            oWriter.WriteAttributeString("compression", NumericToUS(CInt(moTimeframe.Compression)))
                            oWriter.WriteAttributeString("currentSessionOnly", If(mbUseCurrentSessionOnly, "1", "0"))
                            oWriter.WriteAttributeString("tradingSession", NumericToUS(CInt(mnTradingSession)))
                        End If
                        oWriter.WriteString(msRuleText)
                    ' Blank, bare-field and range rules all store the field, both bounds and the
                    ' percent flag, whether or not their type uses each of them.
                    Case Else
                        oWriter.WriteAttributeString("field", msFieldShortName)
                        oWriter.WriteAttributeString("fieldDisplay", msFieldDisplayName)
                        oWriter.WriteAttributeString("upperValue", NumericToUS(mdecUpperValue))
                        oWriter.WriteAttributeString("lowerValue", NumericToUS(mdecLowerValue))
                        oWriter.WriteAttributeString("usePercent", If(mbUsePercent, "1", "0"))
                End Select
                oWriter.WriteEndElement()
            End Using
            ' ToString still works after the Using block has closed the writer and the
            ' StringWriter under it, and by then all output has been flushed.
            Return oText.ToString()
        End Get
    End Property

    ''' <summary>Copies the rule's definition into oRule (its name too with bIncludeName).</summary>
    Public Sub CopyTo(ByVal oRule As CCriteriaRule, ByVal bIncludeName As Boolean)
        ' oRule's private fields can be set directly because it is the same class. The name is
        ' copied only with bIncludeName, and SymbolCount is never copied.
        If bIncludeName Then oRule.msName = msName
        oRule.mnType = mnType
        oRule.msRuleText = msRuleText
        oRule.msSQLText = msSQLText
        oRule.msDescription = msDescription
        oRule.msSymbol = msSymbol
        oRule.msFieldShortName = msFieldShortName
        oRule.msFieldDisplayName = msFieldDisplayName
        oRule.mdecLowerValue = mdecLowerValue
        oRule.mdecUpperValue = mdecUpperValue
        oRule.mbUsePercent = mbUsePercent
        oRule.moTimeframe = moTimeframe
        oRule.mnTradingSession = mnTradingSession
        oRule.mbUseCurrentSessionOnly = mbUseCurrentSessionOnly
    End Sub

End Class

''' <summary>The rules of a list, in the order the scan applies them.</summary>
Public Class CCriteriaRuleCollection
    Inherits CollectionBase

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CCriteriaRule
        Get
            Return CType(List.Item(nIndex), CCriteriaRule)
        End Get
    End Property

    Public Function Add(ByVal oRule As CCriteriaRule) As CCriteriaRule
        ' Returns the same rule, so a caller can add it and keep working on it in one expression.
        List.Add(oRule)
        Return oRule
    End Function

    ''' <summary>Adds an empty rule (the editor's new line) and returns it.</summary>
    Public Function AddRule_Blank() As CCriteriaRule
        ' The rule's name is "" and its type enuBlank, so IsBlankRule is True until the editor
        ' fills it in.
        Return Add(New CCriteriaRule(""))
    End Function

    Public Sub Insert(ByVal nIndex As Integer, ByVal oRule As CCriteriaRule)
        ' Position matters, because the scan applies the rules in collection order.
        List.Insert(nIndex, oRule)
    End Sub

End Class

''' <summary>
''' The named rules users saved for reuse (table CriteriaLibrary of the OmniScan database: Name,
''' Script, the rule's CriteriaRule element). Lists that use a named rule refer to it by name.
''' </summary>
Public Class CCriteriaRuleLibrary

    ''' <summary>
    ''' Created on first use by GetInstance and shared by every caller.
    ''' </summary>
    Private Shared moInstance As CCriteriaRuleLibrary
    ''' <summary>
    ''' Names are compared ignoring case, so "MyRule" and "myrule" are the same entry.
    ''' </summary>
    Private ReadOnly mcolRules As New Dictionary(Of String, CCriteriaRule)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Stays "" until LoadCriteriaLibrary runs; while it is "", AddSavedRule keeps rules in memory
    ''' only.
    ''' </summary>
    Private msDatabase As String = ""

    Public Shared Function GetInstance() As CCriteriaRuleLibrary
        If moInstance Is Nothing Then moInstance = New CCriteriaRuleLibrary
        Return moInstance
    End Function

    ''' <summary>Reads the saved rules of the database the connection opens.</summary>
    Public Shared Sub LoadCriteriaLibrary(ByVal oConnection As VTUtility80.CADOConnection)
        Dim oLibrary As CCriteriaRuleLibrary = GetInstance()
        ' A reload first drops every rule held in memory, so only the rows of the newly opened
        ' database remain.
        oLibrary.mcolRules.Clear()
        ' Records the database file so that AddSavedRule can open it later through the DAO engine.
        oLibrary.msDatabase = CStr(oConnection.Connection("Data Source"))
        Dim oTable As DataTable = oConnection.GetDataTable("SELECT * FROM [CriteriaLibrary]", "CriteriaLibrary")
        For Each oRow As DataRow In oTable.Rows
            Dim oDoc As New XmlDocument
            ' With no resolver, the parser resolves no external resources named in the stored
            ' script.
            oDoc.XmlResolver = Nothing
            oDoc.LoadXml(CStr(oRow("Script")))
            ' Uses the global goSymbolListManager, or a new CSymbolListManager when that is
            ' Nothing. Rows it can't turn into a rule (Nothing) are skipped.
            Dim oRule As CCriteriaRule = If(goSymbolListManager, New CSymbolListManager).CreateCriteriaRuleFromXML(oDoc.DocumentElement, False)
            If oRule IsNot Nothing Then
                ' The row's Name column overrides the name attribute written inside the Script.
                oRule.Name = CStr(oRow("Name"))
                ' The indexer replaces an entry, so when two rows share a name (ignoring case),
                ' the row read last wins.
                oLibrary.mcolRules(oRule.Name) = oRule
            End If
        Next
    End Sub

    Public Function GetRuleByName(ByVal sName As String) As CCriteriaRule
        Dim oRule As CCriteriaRule = Nothing
        ' A Dictionary throws ArgumentNullException on a Nothing key, so Nothing returns Nothing
        ' instead; an unknown name also gives Nothing.
        If sName Is Nothing Then Return Nothing
        mcolRules.TryGetValue(sName, oRule)
        Return oRule
    End Function

    ''' <summary>Saves a rule under its name, in memory and in the library table.</summary>
    Public Sub AddSavedRule(ByVal sName As String, ByVal oRule As CCriteriaRule)
        ' Memory is updated first and replaces any rule already held under that name.
        mcolRules(sName) = oRule
        If msDatabase.Length = 0 Then Exit Sub
        Dim oDB As dao.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(msDatabase, False)
        Try
            Dim oRS As dao.Recordset = oDB.OpenRecordset("CriteriaLibrary", dao.RecordsetTypeEnum.dbOpenTable)
            ' AddNew always appends a row, so saving a name that already exists adds another row;
            ' on reload, the row read last wins.
            oRS.AddNew()
            oRS.Fields("Name").Value = sName
            ' The row stores the rule's own Script, whose name attribute comes from oRule.Name,
            ' while the Name column holds sName.
            oRS.Fields("Script").Value = oRule.Script
            oRS.Update()
            oRS.Close()
        Finally
            ' The database is closed even when opening or updating the recordset throws.
            oDB.Close()
        End Try
    End Sub

End Class
