''' <summary>
''' A trade plan template: its name, what it trades (stocks and futures, options, spreads) and
''' its long and short plans (with CopyLong the short plan is the long one turned short). A plan
''' for a trade is a copy of one of them, given the trade's symbol and quantity.
''' </summary>
Public Class CTradePlanTemplate
    Implements ITradePlanTemplate

    Public Property TemplateName As String = "" Implements ITradePlanTemplate.TemplateName
    Public Property Target As ITradePlanTemplate.enuTemplateTarget Implements ITradePlanTemplate.Target
    Public Property OptionsClass As ITradePlanTemplate.enuOptionsClass Implements ITradePlanTemplate.OptionsClass
    Public Property CopyLong As Boolean Implements ITradePlanTemplate.CopyLong
    Public Property StrategyBased As Boolean Implements ITradePlanTemplate.StrategyBased
    ''' <summary>
    ''' A new template starts with both plans present; ToBinary, Clone, SetTradeInfo and
    ''' ValidateForStrategies cast each plan to CTradePlan, so any plan assigned here has to be a
    ''' CTradePlan.
    ''' </summary>
    Public Property LongPlan As ITradePlan = New CTradePlan With {.LongSide = True} Implements ITradePlanTemplate.LongPlan
    Public Property ShortPlan As ITradePlan = New CTradePlan With {.LongSide = False} Implements ITradePlanTemplate.ShortPlan

    ''' <summary>
    ''' The fields are written in a fixed order (the two enums as Int32, then the long plan before
    ''' the short one), and FromBinary reads them back in exactly that order, so a change to one
    ''' method needs the same change in the other.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As IO.BinaryWriter) Implements ITradePlanTemplate.ToBinary
        oWriter.Write(TemplateName)
        oWriter.Write(CInt(Target))
        oWriter.Write(CInt(OptionsClass))
        oWriter.Write(CopyLong)
        oWriter.Write(StrategyBased)
        CType(LongPlan, CTradePlan).ToBinary(oWriter)
        CType(ShortPlan, CTradePlan).ToBinary(oWriter)
    End Sub

    Public Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As IO.BinaryReader) Implements ITradePlanTemplate.FromBinary
        TemplateName = oReader.ReadString
        Target = CType(oReader.ReadInt32, ITradePlanTemplate.enuTemplateTarget)
        OptionsClass = CType(oReader.ReadInt32, ITradePlanTemplate.enuOptionsClass)
        CopyLong = oReader.ReadBoolean
        StrategyBased = oReader.ReadBoolean
        ' The plans are read into new objects and then assigned, so plan objects held elsewhere
        ' from before the read keep their old content.
        Dim oLong As New CTradePlan, oShort As New CTradePlan
        oLong.FromBinary(oReader, colStops, oOTUtility)
        oShort.FromBinary(oReader, colStops, oOTUtility)
        LongPlan = oLong
        ShortPlan = oShort
        ' Quantity is always 0 here, so a template read from binary carries no trade quantity
        ' until SetTradeInfo is called again.
        SetTradeInfo(sAccountName, 0, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, sTPExchange)
    End Sub

    Public Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate Implements ITradePlanTemplate.Clone
        ' The copy is restored through FromBinary with empty trade info, so its plans get quantity
        ' 0 and zero symbol type, periodicity and compression; the next two lines then replace
        ' both plans with their own clones.
        Dim oCopy As CTradePlanTemplate = modTradePlanEngine.CopyOf(Of CTradePlanTemplate)(AddressOf ToBinary, Sub(oTemplate, oReader) oTemplate.FromBinary("", "", "", "", 0, 0, 0, "", colStops, oOTUtility, oReader))
        oCopy.LongPlan = CType(LongPlan, CTradePlan).Clone(colStops, oOTUtility)
        oCopy.ShortPlan = CType(ShortPlan, CTradePlan).Clone(colStops, oOTUtility)
        Return oCopy
    End Function

    Public Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer Implements ITradePlanTemplate.CompareTo
        ' The comparison is given the two templates' ToBinary writers rather than their
        ' properties, so whatever ToBinary writes, in its order, is what gets compared.
        Return modTradePlanEngine.CompareBinary(AddressOf ToBinary, AddressOf oTemplate.ToBinary)
    End Function

    ''' <summary>Both plans take the trade's quantity, symbol kind and time frame.</summary>
    Public Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String) Implements ITradePlanTemplate.SetTradeInfo
        ' Both plans get the same values; the loop variable is typed CTradePlan, so a plan of
        ' another ITradePlan type would fail the conversion here.
        For Each oPlan As CTradePlan In {LongPlan, ShortPlan}
            oPlan.InitialQuantity = fInitialQuantity
            oPlan.SymbolType = nSymbolType
            oPlan.Periodicity = nPeriodicity
            oPlan.Compression = nCompression
        Next
    End Sub

    ''' <summary>As ValidateForStrategies, for the broker of oOrderSupport.</summary>
    Public Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlanTemplate.Validate
        Return ValidateForStrategies(nError, sError)
    End Function

    ''' <summary>A template needs a name and both plans valid (the short one unless CopyLong).</summary>
    Public Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlanTemplate.ValidateForStrategies
        ' nError is None on every path, even on failure; only sError explains why, set here or by
        ' the plan's own Validate.
        nError = ITradePlan.enuValidationError.None
        ' Nothing is tested first so Trim is never called on it; a name of only spaces counts as
        ' no name.
        If TemplateName Is Nothing OrElse TemplateName.Trim.Length = 0 Then
            sError = TL("The template has no name.")
            Return False
        End If
        ' The long plan is checked first, and when it fails its message in sError is what the
        ' caller sees.
        If Not CType(LongPlan, CTradePlan).Validate(True, "", "", sError) Then Return False
        ' OrElse stops at CopyLong, so with CopyLong True the short plan is not validated at all.
        Return CopyLong OrElse CType(ShortPlan, CTradePlan).Validate(True, "", "", sError)
    End Function

End Class
