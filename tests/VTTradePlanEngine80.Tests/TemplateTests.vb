''' <summary>The trade plan templates as the manager (047) keeps and checks them.</summary>
Public Class TemplateTests

    ''' <summary>The reason the manager refuses to keep the template ("" when it keeps it).</summary>
    Private Shared Function Refusal(ByVal oManager As ITradePlanManager, ByVal oTemplate As ITradePlanTemplate) As String
        Dim sError As String = ""
        oManager.SaveTemplate(oTemplate, sError)
        Return sError
    End Function

    ''' <summary>
    ''' A template kept is read back the same from its file by the next manager (as at the next
    ''' start). A template is refused when a condition leads back to its own step, when an order
    ''' trades 0 %, or when its stop is not one of the loaded stops.
    ''' </summary>
    <Fact>
    Public Sub TemplatesAreKeptAndCheckedByTheirRules()
        Using oFolder As New CEngineFolder(False)
            Dim oManager As ITradePlanManager = New CTradePlanManager(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Dim oTemplate As ITradePlanTemplate = TradePlanTemplates.StopTemplate(oManager, "Kept")
            Assert.Equal("", Refusal(oManager, oTemplate))
            Dim oNext As ITradePlanManager = New CTradePlanManager(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Assert.Equal(0, oNext.TradePlanTemplate("Kept").CompareTo(oTemplate))

            Dim oBack As ITradePlanTemplate = oManager.CloneTemplate(oTemplate)
            oBack.LongPlan.Steps(1).Conditions(0).NextStep = 1
            Assert.Equal("Step 2, condition 1: the next step must be a later step of the plan, or its end.", Refusal(oManager, oBack))
            Dim oNone As ITradePlanTemplate = oManager.CloneTemplate(oTemplate)
            oNone.LongPlan.Steps(0).Conditions(0).Orders(0).QuantityPercent = 0
            Assert.Equal("Step 1, condition 1: an order's quantity must be above 0%.", Refusal(oManager, oNone))
            Dim oUnknown As ITradePlanTemplate = oManager.CloneTemplate(oTemplate)
            oUnknown.LongPlan.Steps(1).Conditions(0).StopInfo = New ITradeCondition.TypeStopInfo With {.sName = "Gone", .asParamNames = {}, .afParamValues = {}}
            Assert.Equal("Step 2, condition 1: the stop 'Gone' is not loaded.", Refusal(oManager, oManager.CloneTemplate(oUnknown)))
        End Using
    End Sub

End Class
