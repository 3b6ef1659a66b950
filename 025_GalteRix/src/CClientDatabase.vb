Option Strict Off
Option Explicit On

''' <summary>
''' The symbols database of one country and symbol type (&lt;List&gt;.osd): the Symbols table the
''' lists and scans query, and its settings (INI table Settings): the database's version and kind,
''' the dates of its last updates, its subscriptions and its OmniScan entitlement.
''' </summary>
Public Class CClientDatabase
    Inherits VTUtility80.CADOConnection

    Private Const SETTINGS_TABLE As String = "Settings"
    Private Const SECT_DATABASE As String = "Database"
    Private Const SECT_DATES As String = "Dates"
    Private Const SECT_ENTITLEMENTS As String = "Entitlements"

    Private ReadOnly msPath As String
    Private ReadOnly mnSymbolType As enuSymbolType
    Private moSettings As VCheck.CIni

    Public Sub New(ByVal sPath As String, ByVal nSymbolType As enuSymbolType)
        MyBase.New("Data Source=" & sPath)
        msPath = sPath
        mnSymbolType = nSymbolType
        Open()
    End Sub

    Public ReadOnly Property Path() As String
        Get
            Return msPath
        End Get
    End Property

    Public ReadOnly Property Settings() As VCheck.CIni
        Get
            If moSettings Is Nothing Then moSettings = New VCheck.CIni(msPath, SETTINGS_TABLE)
            Return moSettings
        End Get
    End Property

    Public ReadOnly Property DatabaseVersion() As Version
        Get
            Return New Version(Settings.LoadData(SECT_DATABASE, "Version", "1.0"))
        End Get
    End Property

    ''' <summary>True for a database as the install package left it (no update applied yet).</summary>
    Public ReadOnly Property IsOriginalDatabase() As Boolean
        Get
            Return Settings.LoadData(SECT_DATABASE, "Original", False)
        End Get
    End Property

    Public ReadOnly Property IsFullHistoryDatabase() As Boolean
        Get
            Return Settings.LoadData(SECT_DATABASE, "FullHistory", False)
        End Get
    End Property

    Public Property OmniScansListsRestored() As Boolean
        Get
            Return Settings.LoadData(SECT_DATABASE, "OmniScansListsRestored", False)
        End Get
        Set(ByVal Value As Boolean)
            Settings.SaveData(SECT_DATABASE, "OmniScansListsRestored", Value)
        End Set
    End Property

    Public Property FundamentalsDate() As Date
        Get
            Return DateSetting("FundamentalsDate")
        End Get
        Set(ByVal Value As Date)
            SetDateSetting("FundamentalsDate", Value)
        End Set
    End Property

    ''' <summary>The date of the newest bar the history of this type holds.</summary>
    Public ReadOnly Property LastHistDate() As Date
        Get
            Return DateSetting("LastCompleteDate")
        End Get
    End Property

    Public Property LastOmniScanEntitledDate() As Date
        Get
            Return DateSetting("LastOmniScanEntitledDate")
        End Get
        Set(ByVal Value As Date)
            SetDateSetting("LastOmniScanEntitledDate", Value)
        End Set
    End Property

    ''' <summary>Whether the data service entitled this database to the OmniScan product.</summary>
    Public Property IsEntitledForOmniScan(ByVal sProduct As String) As Boolean
        Get
            Return Settings.LoadData(SECT_ENTITLEMENTS, sProduct, False)
        End Get
        Set(ByVal Value As Boolean)
            Settings.SaveData(SECT_ENTITLEMENTS, sProduct, Value)
        End Set
    End Property

    ''' <summary>A dated setting of [Dates]; 1/1/1900 when it was never set.</summary>
    Friend Function DateSetting(ByVal sKey As String) As Date
        Return Settings.LoadData(SECT_DATES, sKey, gdNULL_DATE)
    End Function

    Friend Sub SetDateSetting(ByVal sKey As String, ByVal dValue As Date)
        Settings.SaveData(SECT_DATES, sKey, dValue)
    End Sub

    ''' <summary>Runs a statement and returns the number of rows it changed.</summary>
    Public Function Execute(ByVal sSQL As String) As Integer
        Return ExecuteNonQuery(sSQL)
    End Function

    ''' <summary>
    ''' The symbol's row of the Symbols table: its identity, name, class and industry group codes.
    ''' </summary>
    Public Function GetSymbolInfo(ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
        Dim oTable As DataTable = GetDataTable("PARAMETERS [parSymbol] Text; SELECT * FROM [Symbols] WHERE [Symbol] = [parSymbol]", "Symbols", sSymbol)
        If oTable.Rows.Count = 0 Then Return False
        tInfo = New TypeHistoryInfo
        tInfo.tSymbol = SymbolFromRow(oTable.Rows(0), mnSymbolType)
        tInfo.dEndDate = LastHistDate
        Return True
    End Function

    ''' <summary>A TypeSymbol from a row with the Symbols table's columns (those the row has).</summary>
    Friend Shared Function SymbolFromRow(ByVal oRow As DataRow, ByVal nDefaultType As enuSymbolType) As TypeSymbol
        Dim tSymbol As New TypeSymbol(CStr(oRow("Symbol")), ColumnText(oRow, "Country", "US"), ColumnText(oRow, "Exchange", ""), nDefaultType)
        If oRow.Table.Columns.Contains("Type") AndAlso Not IsDBNull(oRow("Type")) Then tSymbol.nType = CType(CInt(oRow("Type")), enuSymbolType)
        tSymbol.sName = ColumnText(oRow, "Name", "")
        tSymbol.nClass = TypeSymbol.SymbolClassEnum(ColumnText(oRow, "Classification", ""))
        tSymbol.sSector = ColumnText(oRow, "MGSECT", "")
        tSymbol.sGroup = ColumnText(oRow, "MG_IG2", "")
        tSymbol.sSubGroup = ColumnText(oRow, "MG_IG3", "")
        If tSymbol.sSector.Length <> 0 Then tSymbol.sSector = "MG" & tSymbol.sSector
        If tSymbol.sGroup.Length <> 0 Then tSymbol.sGroup = "MG" & tSymbol.sGroup
        If tSymbol.sSubGroup.Length <> 0 Then tSymbol.sSubGroup = "MG" & tSymbol.sSubGroup
        Return tSymbol
    End Function

    Private Shared Function ColumnText(ByVal oRow As DataRow, ByVal sColumn As String, ByVal sDefault As String) As String
        If Not oRow.Table.Columns.Contains(sColumn) OrElse IsDBNull(oRow(sColumn)) Then Return sDefault
        Return CStr(oRow(sColumn))
    End Function

    Public Overloads Sub Close()
        If moSettings IsNot Nothing Then
            moSettings.Dispose()
            moSettings = Nothing
        End If
        MyBase.Close()
    End Sub

End Class
