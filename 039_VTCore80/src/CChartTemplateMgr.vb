''' <summary>
''' The chart templates of the program, kept in the ChartTemplates table of the program's settings
''' database (goGlobals.ConfigDatabasePath): one section a template, the names in section
''' "Templates". It also answers how editing a chart treats its template (Options).
''' </summary>
<ComClass(CChartTemplateMgrClassID, CChartTemplateMgrInterfaceID)>
Public Class CChartTemplateMgr

    ''' <summary>
    ''' What editing a chart does to its template: change the template, make the chart a custom
    ''' one, or ask.
    ''' </summary>
    Public Enum enuEditChart
        EditChartUpdateTemplate = 0
        EditChartCreateCustomTemplate = 1
        EditChartAsk = 2
    End Enum

    Public Const STRATEGY_TEMPLATE As String = "(strategy)"
    Public Const CUSTOM_TEMPLATE As String = "(custom)"
    Public Const DEFAULT_TEMPLATE As String = "Default"

    Private Const TEMPLATES_TABLE As String = "ChartTemplates"
    Private Const INI_SECT_TEMPLATES As String = "Templates"
    Private Const INI_SECT_OPTIONS As String = "Options"

    Private moIni As VCheck.CIni
    Private msIniPath As String = ""
    Private ReadOnly mcolTemplates As New Dictionary(Of String, CChartTemplate)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The templates table of the program's settings (kept in memory when the program has no
    ''' settings database).
    ''' </summary>
    Private ReadOnly Property Ini() As VCheck.CIni
        Get
            ' Other program settings (another settings database) read their own templates.
            Dim sPath As String = If(goGlobals Is Nothing, "", If(goGlobals.ConfigDatabasePath, ""))
            If moIni IsNot Nothing AndAlso Not String.Equals(sPath, msIniPath, StringComparison.OrdinalIgnoreCase) Then
                moIni.Dispose()
                moIni = Nothing
                mcolTemplates.Clear()
            End If
            If moIni Is Nothing Then
                If sPath.Length > 0 Then
                    moIni = New VCheck.CIni(sPath, TEMPLATES_TABLE)
                Else
                    moIni = New VCheck.CIni()
                End If
                msIniPath = sPath
            End If
            Return moIni
        End Get
    End Property

    Private Shared Function SectionOf(ByVal sName As String) As String
        Return "Template " & sName
    End Function

    ''' <summary>
    ''' How editing a chart treats its template (Options, EditChartBehaviour; ask by default).
    ''' </summary>
    Public Property EditChartBehaviour() As enuEditChart
        Get
            Return CType(goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "EditChartBehaviour", CInt(enuEditChart.EditChartAsk)), enuEditChart)
        End Get
        Set(ByVal Value As enuEditChart)
            goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "EditChartBehaviour", CInt(Value))
        End Set
    End Property

    ''' <summary>
    ''' The template new charts take.
    ''' </summary>
    Public Function GetDefaultTemplate() As String
        Return Ini.LoadData(INI_SECT_TEMPLATES, "Default", DEFAULT_TEMPLATE)
    End Function

    Public Sub SetDefaultTemplate(ByVal sName As String)
        Ini.SaveData(INI_SECT_TEMPLATES, "Default", sName)
    End Sub

    ''' <summary>
    ''' The names of the saved templates.
    ''' </summary>
    Public Function GetTemplateNames() As String()
        Dim sNames As String = Ini.LoadData(INI_SECT_TEMPLATES, "Names", "")
        If sNames.Length = 0 Then Return New String() {}
        Return sNames.Split("|"c)
    End Function

    ''' <summary>
    ''' The template of that name (one object for all charts that use it), read from the settings;
    ''' Nothing when there is none, unless bCreateIfMissing makes (and saves) a new one.
    ''' </summary>
    Public Function GetTemplateEx(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As CChartTemplate
        ' The program's charts share the templates of goChartTemplateMgr (the one Chart Options edits).
        If Me IsNot goChartTemplateMgr Then Return goChartTemplateMgr.GetTemplateEx(sName, bCreateIfMissing)
        Dim oTemplate As CChartTemplate = Nothing
        Dim oIni As VCheck.CIni = Ini
        If mcolTemplates.TryGetValue(sName, oTemplate) Then Return oTemplate

        oTemplate = New CChartTemplate(sName)
        If oIni.IsExistSection(SectionOf(sName)) Then
            oTemplate.LoadFrom(oIni, SectionOf(sName))
        ElseIf bCreateIfMissing Then
            SaveTemplate(oTemplate)
        Else
            Return Nothing
        End If
        mcolTemplates(sName) = oTemplate
        Return oTemplate
    End Function

    ''' <summary>
    ''' Writes a template (a new one joins the names).
    ''' </summary>
    Public Sub SaveTemplate(ByVal oTemplate As CChartTemplate)
        ' Written through goChartTemplateMgr, whose settings answer the lists and Chart Options.
        If Me IsNot goChartTemplateMgr Then goChartTemplateMgr.SaveTemplate(oTemplate) : Exit Sub
        oTemplate.SaveTo(Ini, SectionOf(oTemplate.Name))
        Dim colNames As New List(Of String)(GetTemplateNames())
        If Not colNames.Contains(oTemplate.Name, StringComparer.OrdinalIgnoreCase) Then
            colNames.Add(oTemplate.Name)
            Ini.SaveData(INI_SECT_TEMPLATES, "Names", String.Join("|", colNames))
        End If
        mcolTemplates(oTemplate.Name) = oTemplate
    End Sub

    ''' <summary>
    ''' Saves a copy of a template under a new name; returns the copy.
    ''' </summary>
    Public Function SaveTemplateAs(ByVal oTemplate As CChartTemplate, ByVal sName As String) As CChartTemplate
        Dim oCopy As CChartTemplate = oTemplate.Clone()
        oCopy.Name = sName
        SaveTemplate(oCopy)
        Return oCopy
    End Function

    ''' <summary>
    ''' The template a strategy keeps for a symbol and time frame, or Nothing.
    ''' </summary>
    Public Function GetStrategyTemplate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CChartTemplate
        Dim sName As String = STRATEGY_TEMPLATE & " " & sSymbol & "|" & sCountry & "|" & sExchange & "|" & CInt(nSymbolType) & "|" & CInt(nPeriodicity) & "|" & nCompression
        Dim oTemplate As CChartTemplate = GetTemplateEx(sName, False)
        If oTemplate IsNot Nothing Then oTemplate.StrategyTemplate = True
        Return oTemplate
    End Function

    ''' <summary>
    ''' Edit > Chart Options: the chart options dialog on a template (the default one when no name
    ''' is given; made when missing). True when the user closed it with the changes applied and
    ''' saved. The program's charts share the templates of goChartTemplateMgr, so every manager
    ''' edits those.
    ''' </summary>
    Public Function EditChartOptions(Optional ByVal sTemplate As String = "", Optional ByVal oOwner As IWin32Window = Nothing) As Boolean
        Dim oMgr As CChartTemplateMgr = goChartTemplateMgr
        If String.IsNullOrEmpty(sTemplate) Then sTemplate = oMgr.GetDefaultTemplate()
        Dim oTemplate As CChartTemplate = oMgr.GetTemplateEx(sTemplate, True)
        Using frm As New frmChartOptions
            Return frm.EditTemplate(oTemplate, oOwner)
        End Using
    End Function
End Class
