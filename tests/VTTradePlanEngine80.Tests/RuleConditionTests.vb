''' <summary>A plan's rule condition (a script), as the trade plans block builds and runs it.</summary>
Public Class RuleConditionTests

    ''' <summary>
    ''' The rule "Close > 11" of the long plan's step 2, condition 1 in block B1 of strategy S,
    ''' saved and built as the block builds its plans' rules, holds on the bars closing above 11;
    ''' tested from the entry on, it is met on the first of them.
    ''' </summary>
    <Fact>
    Public Sub RuleConditionHoldsWhereItsScriptDoes()
        Dim sAppPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "VTTradePlanEngine80.Tests." & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sAppPath)
        VCheck.modGlobals.gsAppPath = sAppPath
        modOTError.InitError(sAppPath, "VelmeVik.Log")
        goProcess = New CProcessStatus
        Using oIDE As New VTVBA80.CIDE
            Dim sKey As String = "_S_B1_LongPlan"
            Dim sErrors As String = Nothing
            VTVBA80.CIDE.SaveScript(enumVBAScriptType.enuTradePlans, sKey, VTVBA80.CIDE.ScriptNameFix(sKey & "_1_0").Trim, "Return Close > 11", True)
            ' The global scripts first, as the program builds them at its start.
            Assert.True(oIDE.Compile(enuVBACompileProject.enuGlobalAndOmniPilot, "", False, False, False, False, Nothing, sErrors), sErrors)
            Assert.True(oIDE.Compile(enuVBACompileProject.vbcTradePlan, sKey, False, False, False, False, Nothing, sErrors), sErrors)

            Dim oRule As New CTradeCondition With {.ConditionType = ITradeCondition.enuConditionType.enuVirtual, .VirtualType = ITradeCondition.enuVirtualType.enuVBA, .VBARule = "Close > 11"}
            Dim oDP As New PatternSeries.CSeriesDP
            For Each fClose As Single In {10, 12, 11, 13}
                oDP.AddClose(fClose)
            Next
            Assert.Equal({False, True, False, True}, oRule.TestVBA_Strategy("S", "B1_LongPlan", oDP, New VTIndi80.CIndicatorLib, 1, 0, Nothing, Nothing))
            Dim nExitRec As Integer
            Assert.True(oRule.TestVBA_Strategy("S", "B1_LongPlan", oDP, New VTIndi80.CIndicatorLib, 1, 0, 2, Nothing, Nothing, nExitRec))
            Assert.Equal(3, nExitRec)
        End Using
        VCheck.modGlobals.gsAppPath = Nothing
        IO.Directory.Delete(sAppPath, True)
    End Sub

End Class
