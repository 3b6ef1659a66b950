' Shows a modal-style summary of one neural-network scoring probe. The constructor stores the
' input collection and probe, then builds a sorted grid of the inputs, describes the target
' calculation, and fills score labels. The table must exist before the view wraps it, and the view
' before rows are added. The grid's Result column is owner-drawn, so the Long and Short text
' written by SetupInputs is replaced by the icons loaded in SetupGridDrawing.
Option Strict On
Option Explicit On

Imports System.IO

Friend Class frmBlockScoringProbe
    Inherits VTBase80.frmBase

    ''' <summary>
    ''' Loaded once in SetupGridDrawing and reused on every OwnerDrawCell paint of a Result cell
    ''' whose text is "Long"; moShortImage does the same for "Short".
    ''' </summary>
    Private moLongImage As Image
    Private moShortImage As Image
    Private moProbe As VTUtility80.CAIProbe
    ''' <summary>
    ''' Backing table for the grid; rows are only added through mdvNNInputs so they follow its sort.
    ''' </summary>
    Private mdtNNInputs As DataTable
    Private mdvNNInputs As DataView
    ''' <summary>
    ''' 1-based VB Collection of modAIUtils.TypeInput, walked in order by SetupInputs.
    ''' </summary>
    Private mcolInputs As Collection

    Friend Sub New(ByVal nSignal As VTBase80.enuSignals, ByVal nScore As Integer, _
                    ByVal colInputs As Collection, ByVal sNNInfo As String, _
                    ByVal nTargetType As VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType, _
                    ByVal oStopNBar As VTBase80.CStopBase, ByVal oStopNPP As VTBase80.CStopBase, _
                    ByVal oProbe As VTUtility80.CAIProbe, ByVal fPrediction As Single, ByVal fActualValue As Single, _
                    ByVal nActualScore As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Icon = New System.Drawing.Icon(VTUtility80.modAppUtils.AppPath & "\Bitmaps\VelmeVik.ico")

        ' Both fields must be set before SetupInputs runs, because it reads mcolInputs and
        ' moProbe.AIResults.
        mcolInputs = colInputs
        moProbe = oProbe

        ' Order matters: the columns must exist before SetupGridDrawing marks Result as
        ' owner-drawn and before BindDataTables binds the view.
        InitializeDataTable()
        SetupGridDrawing()
        BindDataTables()
        SetupInputs()
        SetupTarget(nTargetType, oStopNBar, oStopNPP)

        lblInformation.Text = sNNInfo

        Dim oResources As New VTVotingEngineResource80.VotingEngineResource
        Dim oStream As Stream

        ' Picks the header icon from the signal; any value other than Long or Short falls to the X
        ' icon.
        Select Case nSignal
            Case VTBase80.enuSignals.Long
                oStream = oResources.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.Long.ico")
            Case VTBase80.enuSignals.Short
                oStream = oResources.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.Short.ico")
            Case Else
                oStream = oResources.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.X.ico")
        End Select

        lblCutOff.Text = VCheck.modLocalize.TL("Score: " & CStr(nScore))

        lblPrediction.Text = VCheck.modLocalize.TL("Predicted Value: " & CStr(System.Math.Round(fPrediction, 5)))

        ' A NaN actual value means no outcome is known, so the actual value, actual score and
        ' error labels all show Not Available instead of numbers.
        If Single.IsNaN(fActualValue) = True Then
            lblActual.Text = VCheck.modLocalize.TL("Actual Value: Not Available")
            lblError.Text = VCheck.modLocalize.TL("Score Error: Not Available")
            lblActualScore.Text = VCheck.modLocalize.TL("Actual Score: Not Available")
        Else
            lblActual.Text = VCheck.modLocalize.TL("Actual Value: " & CStr(System.Math.Round(fActualValue, 5)))
            ' Error is the absolute percent difference relative to the predicted score, e.g.
            ' nScore 50 and nActualScore 45 give |(45 - 50) / 50 * 100| = 10, shown as "10 %"; the
            ' / operator yields a Double here even with Integer operands.
            lblError.Text = VCheck.modLocalize.TL("Score Error: " & CStr(System.Math.Round(Math.Abs((nActualScore - nScore) / nScore * 100), 2)) & " %")
            lblActualScore.Text = VCheck.modLocalize.TL("Actual Score: " & nActualScore)
        End If

        picFilterSignal.Image = System.Drawing.Image.FromStream(oStream)
    End Sub
    Private Sub InitializeDataTable()

        mdtNNInputs = New DataTable

        mdtNNInputs.Columns.Add("Number", Type.GetType("System.Int16"))
        mdtNNInputs.Columns.Add("Input", Type.GetType("System.String"))
        mdtNNInputs.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtNNInputs.Columns.Add("Timeframe", Type.GetType("System.String"))
        mdtNNInputs.Columns.Add("Dynamic", Type.GetType("System.Boolean"))
        mdtNNInputs.Columns.Add("Result", Type.GetType("System.String"))
    End Sub

    Private Sub SetupGridDrawing()
        Dim oResources As New VTVotingEngineResource80.VotingEngineResource
        Dim oStream As Stream

        ' With OwnerDraw on, tdbInputs_OwnerDrawCell is raised for every Result cell.
        tdbInputs.Splits(0).DisplayColumns("Result").OwnerDraw = True

        oStream = oResources.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.Long.ico")
        moLongImage = System.Drawing.Image.FromStream(oStream)
        oStream = oResources.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.Short.ico")
        moShortImage = System.Drawing.Image.FromStream(oStream)
    End Sub

    Private Sub BindDataTables()

        mdvNNInputs = New DataView(mdtNNInputs)

        ' The grid lists inputs by Number regardless of their order in mcolInputs.
        mdvNNInputs.Sort = "Number"

        tdbInputs.SetDataBinding(mdvNNInputs, "", True)
    End Sub

    Private Sub SetupInputs()
        Dim nLoop As Integer
        Dim nIndex As Integer = 0
        Dim oRow As DataRowView
        Dim sResult As String
        Dim sTimeframe As String
        Dim oInput As modAIUtils.TypeInput

        ' The loop counts from 0, but Collection items are 1-based, hence nLoop + 1.
        For nLoop = 0 To (mcolInputs.Count - 1)

            oInput = CType(mcolInputs.Item(nLoop + 1), modAIUtils.TypeInput)

            'we do not display longs  if the filter is short and vice versa
            If (moProbe.LongSig = True And oInput.nSignal <> VTUtility80.modAITypes.enuAISignalType.Short) Or (moProbe.LongSig = False And oInput.nSignal <> VTUtility80.modAITypes.enuAISignalType.Long) Then

                ' nIndex counts only the inputs that pass the filter, so AIResults is indexed by
                ' position among displayed inputs, not by position in mcolInputs.
                sResult = ""
                'Set the result column value
                If moProbe.AIResults(nIndex).BoolOperator Then
                    If moProbe.AIResults(nIndex).Value = 0 Then
                        sResult = "False"
                    ElseIf moProbe.AIResults(nIndex).Value = 1 Then
                        sResult = "True"
                    End If
                ElseIf moProbe.AIResults(nIndex).SystemBased Then
                    If moProbe.AIResults(nIndex).Value = VTBase80.enuSignals.Long Then
                        sResult = "Long"
                    ElseIf moProbe.AIResults(nIndex).Value = VTBase80.enuSignals.Short Then
                        sResult = "Short"
                    ElseIf moProbe.AIResults(nIndex).Value = VTBase80.enuSignals.X Then
                        sResult = "No Signal"
                    End If
                Else
                    sResult = CStr(moProbe.AIResults(nIndex).Value)
                End If

                ' AddNew on the view adds a row to mdtNNInputs; EndEdit commits it so it appears
                ' in the sorted view.
                oRow = mdvNNInputs.AddNew()
                oRow.Item("Number") = oInput.nNumber
                oRow.Item("Input") = oInput.sFormula
                oRow.Item("Symbol") = oInput.sSymbol
                ' Offsets are shown relative to the current bar, e.g. 3 gives "Current + 3", -2
                ' gives "Current - 2", and 0 stays "Current".
                sTimeframe = "Current"
                If oInput.nTimeframe > 0 Then
                    sTimeframe = sTimeframe & " + " & oInput.nTimeframe.ToString
                End If
                If oInput.nTimeframe < 0 Then
                    sTimeframe = sTimeframe & " - " & Math.Abs(oInput.nTimeframe).ToString
                End If
                oRow.Item("Timeframe") = sTimeframe
                oRow.Item("Dynamic") = oInput.bDynamic

                oRow.Item("Result") = sResult
                oRow.EndEdit()

                nIndex += 1
            End If
        Next
    End Sub

    Private Sub SetupTarget(ByVal nTargetType As VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType, ByVal oStopNBar As VTBase80.CStopBase, ByVal oStopNPP As VTBase80.CStopBase)

        ' An unlisted target type leaves lblCalculation with its designer text.
        Select Case nTargetType
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.ProfitPerTrade
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Profit per Trade")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.APR
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: APR")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.Direction
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Direction")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.SignalToNoiseRatio
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Signal To Noise Ratio")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.Excursion
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Excursion")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.WildersRisk
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Wilders Risk")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.Range
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Range")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.NetRange
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Net Range")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.RangeSignChanges
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Range Sign Changes")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.DirectionChanges
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Direction Changes")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.HurstExponent
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Hurst Exponent")
            Case VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.CustomFormula
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: OmniLanguage Formula")
        End Select

        ' The N-bar stop takes priority over the next-pivot-point stop; when neither is enabled,
        ' the target is the strategy's own exits.
        If oStopNBar.Enabled = True Then

            lblTarget.Text = VCheck.modLocalize.TL("Target: N-bars")
            ' The first parameter of the N-bar stop is shown as the bar count.
            lblTargetInfo.Text = VCheck.modLocalize.TL("Number of bars: " & oStopNBar.ParameterValue(0).ToString)

        ElseIf oStopNPP.Enabled = True Then

            lblTarget.Text = VCheck.modLocalize.TL("Target: Next Pivot Point")
            ' An unlisted term leaves lblTargetInfo unchanged.
            Select Case oStopNPP.Term
                Case VTBase80.enuTerm.ShortTerm
                    lblTargetInfo.Text = "Term: Short"
                Case VTBase80.enuTerm.MediumTerm
                    lblTargetInfo.Text = "Term: Medium"
                Case VTBase80.enuTerm.LongTerm
                    lblTargetInfo.Text = "Term: Long"
            End Select
        Else
            lblTarget.Text = VCheck.modLocalize.TL("Target: Srategy's Exits")
            lblTargetInfo.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Supplies the localized frame captions and button text; the &amp; before O makes O the
    ''' button's access key.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraNNScore.Text = VCheck.modLocalize.TL("Neural Network Score")
        fraInformation.Text = VCheck.modLocalize.TL("Neural Network Information")

        cmdOK.Text = VCheck.modLocalize.TL("&OK")
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sBuild As String = String.Empty

        ' The Catch only runs when FilterNativeException returns True, and the sBuild text is
        ' appended to the logged stack trace.
        Try
            Me.Close()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sBuild)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sBuild, True)
        End Try
    End Sub

    Private Sub tdbInputs_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbInputs.OwnerDrawCell
        Dim sBuild As String = String.Empty

        'do the background again so we can prevent overlapping color
        'Note: Overlapping color is still there without this handler since
        ' it is not drawing the background first and simply drawing the items...instead
        ' the background must be drawn first and then the stuff on top.
        Try
            Dim b As Drawing.SolidBrush

            ' The cell background is filled with the cell style's colour before anything else is
            ' drawn, so an icon never sits on top of stale content.
            b = New Drawing.SolidBrush(e.Style.BackColor)
            e.Graphics.FillRectangle(b, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)

            ' Handled is set only for Long and Short, so the grid still draws the text of every
            ' other cell over the freshly filled background.
            If e.Text = "Long" Then
                e.Handled = True
                ' The icon is inset 2 pixels from the cell's top-left corner. The same applies to
                ' the short icon below.
                e.Graphics.DrawImage(moLongImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
            ElseIf e.Text = "Short" Then
                e.Handled = True
                e.Graphics.DrawImage(moShortImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
            End If

            ' The brush is created for each paint, so it is disposed here after both drawing
            ' branches.
            b.Dispose()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sBuild)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sBuild, True)
        End Try
    End Sub
End Class
