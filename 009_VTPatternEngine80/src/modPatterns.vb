Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' The pattern statistics the analysis (020) keeps in the profile database: one table a pattern
''' strength (PatternStats0 to PatternStats5), one row a symbol and timeframe, holding the final
''' pattern found at that strength (its name, short name, strength, direction and date). The focus
''' list takes the pattern columns from these tables.
''' </summary>
Public Module modPatterns

    Private Const PATTERN_STATS_TABLE As String = "PatternStats"

    ''' <summary>
    ''' Creates the statistics table of a strength in the open profile when it is missing.
    ''' </summary>
    Public Sub CheckPatternStatsTable(ByVal nPower As enuPatternPower)
        Dim sTable As String = PATTERN_STATS_TABLE & CInt(nPower)

        If VTUtility80.modUtilityMain.goGlobals.gdbProfile Is Nothing Then Exit Sub
        If Not VTUtility80.modDBUtils.DAOTableExists(VTUtility80.modUtilityMain.goGlobals.gdbProfile, sTable) Then
            VTUtility80.modUtilityMain.goGlobals.gdbProfile.Execute("CREATE TABLE [" & sTable & "] ([Symbol] TEXT(20), [Country] TEXT(5), [Exchange] TEXT(20), [SymbolType] SHORT, " & _
                "[Periodicity] SHORT, [Compression] SHORT, [Date] DATETIME, [PName] TEXT(64), [PAT] TEXT(20), [STR] SHORT, [PD] SHORT)")
        End If
    End Sub

    ''' <summary>
    ''' The lab's PS table (strength 0) starts at the vote's start date: the symbol's row for the
    ''' timeframe gets the trade date of dStartDate and no pattern yet.
    ''' </summary>
    Public Sub UpdatePSStats(ByVal oDP As COTDPBase, ByVal dStartDate As Date, ByVal oTP As INSTradePeriodPC)
        Dim oInfo As New CPatternInfo

        oInfo.Reset()
        oInfo.FinalDate(enuPatternPower.enuPatternPowerOff) = oTP.MakeTradeDate(dStartDate)
        CheckPatternStatsTable(enuPatternPower.enuPatternPowerOff)
        If WritePatternStats(oDP, oInfo, enuPatternPower.enuPatternPowerOff) = 0 Then
            Dim rs As dao.Recordset = VTUtility80.modUtilityMain.goGlobals.gdbProfile.OpenRecordset(PATTERN_STATS_TABLE & "0")
            rs.AddNew()
            rs.Fields("Symbol").Value = oDP.Symbol
            rs.Fields("Country").Value = oDP.Country
            rs.Fields("Exchange").Value = oDP.Exchange
            rs.Fields("SymbolType").Value = oDP.SymbolType
            rs.Fields("Periodicity").Value = oDP.Periodicity
            rs.Fields("Compression").Value = oDP.Compression
            rs.Update()
            rs.Close()
            WritePatternStats(oDP, oInfo, enuPatternPower.enuPatternPowerOff)
        End If
    End Sub

    ''' <summary>
    ''' Writes the final pattern of strength nPower into the symbol's row of that strength's table
    ''' (the row exists: the analysis checks it first).
    ''' </summary>
    Public Sub UpdatePatternStats(ByVal oDP As COTDPBase, ByVal oPatternInfo As CPatternInfo, ByVal nPower As enuPatternPower)
        WritePatternStats(oDP, oPatternInfo, nPower)
    End Sub

    Private Function WritePatternStats(ByVal oDP As COTDPBase, ByVal oPatternInfo As CPatternInfo, ByVal nPower As enuPatternPower) As Integer
        Dim oQuery As dao.QueryDef

        oQuery = VTUtility80.modUtilityMain.goGlobals.gdbProfile.CreateQueryDef("", "PARAMETERS [parDATE] DateTime, [parPNAME] Text, [parPAT] Text, [parSTR] Short, [parPD] Short, " & _
            "[parSYMBOL] Text, [parCOUNTRY] Text, [parEXCHANGE] Text, [parSYMBOLTYPE] Short, [parPERIODICITY] Short, [parCOMPRESSION] Short; UPDATE [" & PATTERN_STATS_TABLE & CInt(nPower) & "] SET [Date] = [parDATE], [PName] = [parPNAME], [PAT] = [parPAT], [STR] = [parSTR], [PD] = [parPD]" & _
            " WHERE [Symbol] = [parSYMBOL] AND [Country] = [parCOUNTRY] AND [Exchange] = [parEXCHANGE] AND [SymbolType] = [parSYMBOLTYPE] AND [Periodicity] = [parPERIODICITY] AND [Compression] = [parCOMPRESSION]")
        oQuery.Parameters("parDATE").Value = oPatternInfo.FinalDate(nPower)
        oQuery.Parameters("parPNAME").Value = oPatternInfo.FinalPattern(nPower)
        oQuery.Parameters("parPAT").Value = oPatternInfo.FinalShortName(nPower)
        oQuery.Parameters("parSTR").Value = CInt(oPatternInfo.FinalStrength(nPower))
        oQuery.Parameters("parPD").Value = CInt(oPatternInfo.FinalDirection(nPower))
        oQuery.Parameters("parSYMBOL").Value = oDP.Symbol
        oQuery.Parameters("parCOUNTRY").Value = oDP.Country
        oQuery.Parameters("parEXCHANGE").Value = oDP.Exchange
        oQuery.Parameters("parSYMBOLTYPE").Value = CInt(oDP.SymbolType)
        oQuery.Parameters("parPERIODICITY").Value = CInt(oDP.Periodicity)
        oQuery.Parameters("parCOMPRESSION").Value = CInt(oDP.Compression)
        oQuery.Execute()
        Return oQuery.RecordsAffected
    End Function

End Module
