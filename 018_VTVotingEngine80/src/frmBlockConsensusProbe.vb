''' <summary>
''' Shows one consensus-matrix evaluation in a dialog: the signal icon, the score, the predicted and
''' actual values, the target settings, and a grid of inputs with their results, bins and rescaled
''' scores. The constructor stores the inputs collection, probe and matrix. It then builds the
''' table, marks owner-drawn columns, binds a sorted view and fills the rows before setting the
''' labels. SetupInputs walks the input collection and the probe's results in step, with a separate
''' counter that advances only for inputs matching the probe's direction. The report button passes
''' every probe result to the matrix for a sample report.
''' </summary>
Friend Class frmBlockConsensusProbe
    ''' <summary>
    ''' Icons drawn in place of "Long" and "Short" cell text; SetupGridDrawing loads them once and
    ''' tdbInputs_OwnerDrawCell draws them.
    ''' </summary>
    Private moLongImage As Drawing.Image
    Private moShortImage As Drawing.Image

    Private moProbe As VTUtility80.CAIProbe
    Private moMatrix As VTConsensusMatrixSolver80.CMatrix
    ''' <summary>
    ''' Identifier handed to the matrix when the sample report is requested.
    ''' </summary>
    Private msUniqueID As String

    Private mdtInputs As DataTable
    Private mdvInputs As DataView
    ''' <summary>
    ''' Read as a 1-based VB Collection in SetupInputs, one TypeInput per item.
    ''' </summary>
    Private mcolInputs As Collection

    Friend Sub New(ByVal nSignal As VTBase80.enuSignals, ByVal nScore As Integer, ByVal colInputs As Collection, ByVal sNNInfo As String, ByVal nTargetType As VTConsensusMatrixSolver80.CMatrix.enuTargetType, ByVal oStopNBar As VTBase80.CStopBase, ByVal oStopNPP As VTBase80.CStopBase, ByVal oProbe As VTUtility80.CAIProbe, ByVal fPrediction As Single, ByVal fActualValue As Single, ByVal nActualScore As Integer, ByVal oMatrix As VTConsensusMatrixSolver80.CMatrix, ByVal sUniqueID As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = New Drawing.Icon(VTUtility80.modAppUtils.AppPath() & "\Bitmaps\VelmeVik.ico")

        Dim oRes As VTVotingEngineResource80.VotingEngineResource

        ' These fields must be set before the setup calls below, because SetupInputs reads the
        ' collection, probe and matrix.
        mcolInputs = colInputs
        moProbe = oProbe
        moMatrix = oMatrix
        msUniqueID = sUniqueID
        ' The order matters: BindDataTables wraps mdtInputs, so the table must exist first, and
        ' SetupInputs adds rows through mdvInputs, so binding must come before it.
        InitializeDataTable()
        SetupGridDrawing()
        BindDataTables()
        SetupInputs()
        SetupTarget(nTargetType, oStopNBar, oStopNPP)

        lblInformation.Text = sNNInfo

        oRes = New VTVotingEngineResource80.VotingEngineResource

        Dim oImage As System.IO.Stream

        ' Any signal other than Long or Short falls back to the X icon; the stream is turned into
        ' the picture only at the end of the constructor.
        Select Case nSignal
            Case VTBase80.enuSignals.Long
                oImage = oRes.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.Long.ico")
            Case VTBase80.enuSignals.Short
                oImage = oRes.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.Short.ico")
            Case Else
                oImage = oRes.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.X.ico")
        End Select

        ' The score is concatenated before translation, so TL receives the full text.
        lblCutOff.Text = VCheck.modLocalize.TL("Score: " & nScore)

        ' Target Measurement

        lblPrediction.Text = VCheck.modLocalize.TL("Predicted Value: " & Math.Round(fPrediction, 5))
        ' A NaN actual value means no outcome is known yet, so all three outcome labels say so
        ' instead of showing numbers.
        If Single.IsNaN(fActualValue) = True Then
            lblActual.Text = VCheck.modLocalize.TL("Actual Value: Not Available")
            lblError.Text = VCheck.modLocalize.TL("Score Error: Not Available")
            lblActualScore.Text = VCheck.modLocalize.TL("Actual Score: Not Available")
        Else
            lblActual.Text = VCheck.modLocalize.TL("Actual Value: " & Math.Round(fActualValue, 5))
            ' Relative error of the actual score against the predicted score, as a percentage; for
            ' example, score 40 and actual score 50 give |(50 - 40) / 40 * 100| = 25 %.
            lblError.Text = VCheck.modLocalize.TL("Score Error: " & Math.Round(Math.Abs((nActualScore - nScore) / nScore * 100), 2) & " %")
            lblActualScore.Text = VCheck.modLocalize.TL("Actual Score: " & nActualScore)
        End If

        picFilterSignal.Image = Drawing.Image.FromStream(oImage)
    End Sub
    ''' <summary>
    ''' The column names must match those used by SetupGridDrawing and SetupInputs, because both
    ''' look the columns up by name.
    ''' </summary>
    Private Sub InitializeDataTable()
        mdtInputs = New DataTable
        mdtInputs.Columns.Add("Number", Type.GetType("System.Int16"))
        mdtInputs.Columns.Add("Variable", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Condition", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Timeframe", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Dynamic", Type.GetType("System.Boolean"))
        mdtInputs.Columns.Add("Result", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Bin Value", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Low Value", Type.GetType("System.String"))
        mdtInputs.Columns.Add("High Value", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Condition Result", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Score", Type.GetType("System.Single"))
    End Sub
    Private Sub SetupGridDrawing()
        Dim oImage As System.IO.Stream
        Dim oRes As VTVotingEngineResource80.VotingEngineResource

        oRes = New VTVotingEngineResource80.VotingEngineResource

        ' These four columns are owner-drawn so that "Long" or "Short" text can be replaced by an
        ' icon in tdbInputs_OwnerDrawCell.
        tdbInputs.Splits(0).DisplayColumns("Result").OwnerDraw = True
        tdbInputs.Splits(0).DisplayColumns("Bin Value").OwnerDraw = True
        tdbInputs.Splits(0).DisplayColumns("Low Value").OwnerDraw = True
        tdbInputs.Splits(0).DisplayColumns("High Value").OwnerDraw = True

        oImage = oRes.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.Long.ico")
        moLongImage = Drawing.Image.FromStream(oImage)

        oImage = oRes.GetType.Assembly.GetManifestResourceStream("VTVotingEngineResource80.Short.ico")
        moShortImage = Drawing.Image.FromStream(oImage)
    End Sub
    Private Sub BindDataTables()
        ' Initialize our Dataviews for our grids

        mdvInputs = New DataView(mdtInputs)
        ' Sorting on Number shows the rows in input-number order whatever order they were added
        ' in.
        mdvInputs.Sort = "Number"
        tdbInputs.SetDataBinding(mdvInputs, "", True)
    End Sub
    Private Sub SetupInputs()
        Dim oInput As modAIUtils.TypeInput
        Dim n As Integer
        Dim nCount As Integer
        Dim nValue As Integer
        Dim fLowValue As Single
        Dim fHighValue As Single
        Dim sResult As String
        Dim fScore As Single
        Dim drv As DataRowView
        Dim sEvaluation As String


        ' n indexes both moProbe.AIResults and the matrix, and it advances only for included
        ' inputs, so the results are matched to inputs by position among the included ones.
        n = 0

        ' The Collection is 1-based, so item nCount + 1 is read.
        For nCount = 0 To mcolInputs.Count - 1
            oInput = mcolInputs(nCount + 1)
            ' A long probe skips Short-only inputs and a short probe skips Long-only inputs;
            ' inputs of any other signal type are included for both directions.
            If (moProbe.LongSig = True And oInput.nSignal <> VTUtility80.modAITypes.enuAISignalType.Short) Or
                (moProbe.LongSig = False And oInput.nSignal <> VTUtility80.modAITypes.enuAISignalType.Long) Then
                sResult = ""
                fScore = moProbe.AIResults(n).Value
                nValue = 0
                ' NaN and the two extreme Single values are kept away from CInt, leaving nValue at
                ' 0 for them.
                If Single.IsNaN(fScore) = False AndAlso fScore > Single.MinValue AndAlso fScore < Single.MaxValue Then
                    nValue = CInt(fScore)
                End If

                ' Boolean operators map 0 and 1 to False and True, and system-based results map 1,
                ' 2 and 0 to Long, Short and No Signal; other values leave the text empty. Plain
                ' results show the raw value.
                If moProbe.AIResults(n).BoolOperator Then
                    If nValue = 0 Then
                        sResult = "False"
                    ElseIf nValue = 1 Then
                        sResult = "True"
                    End If
                ElseIf moProbe.AIResults(n).SystemBased Then
                    If nValue = 1 Then
                        sResult = "Long"
                    ElseIf nValue = 2 Then
                        sResult = "Short"
                    ElseIf nValue = 0 Then
                        sResult = "No Signal"
                    End If
                Else
                    sResult = CStr(fScore)
                End If

                ' AddNew starts a pending row that is committed to mdtInputs only by the EndEdit
                ' below.
                drv = mdvInputs.AddNew

                drv.Item("Number") = oInput.nNumber
                drv.Item("Variable") = oInput.sFormula
                drv.Item("Condition") = oInput.sCondition

                drv.Item("Symbol") = oInput.sSymbol

                ' For example, a timeframe of -3 gives "Current - 3", 2 gives "Current + 2", and 0
                ' gives just "Current".
                sEvaluation = "Current"
                If oInput.nTimeframe > 0 Then sEvaluation &= " + " & oInput.nTimeframe.ToString
                If oInput.nTimeframe < 0 Then sEvaluation &= " - " & Math.Abs(oInput.nTimeframe).ToString

                drv.Item("Timeframe") = sEvaluation
                drv.Item("Dynamic") = oInput.bDynamic

                drv.Item("Result") = sResult

                drv.Item("Condition Result") = CStr(IIf(moProbe.AIResults(n).ConditionResult, "True", "False"))

                Dim fCoefficient As Single
                Dim fResult As Single

                ' The coefficient for result n is rescaled into the value shown in the Score
                ' column.
                fCoefficient = moMatrix.GetCoefficient(n, moProbe.AIResults(n).Value, fLowValue, fHighValue, nValue)
                fResult = moMatrix.RescaleScore(fCoefficient)

                ' Only Bin and HT_NoBitOp inputs show a bin number and low and high bounds; every
                ' other type repeats the result text in all three columns.
                If oInput.nType <> VTUtility80.modAITypes.enuAIMeasurementType.Bin And
                    oInput.nType <> VTUtility80.modAITypes.enuAIMeasurementType.HT_NoBitOp Then

                    drv.Item("Bin Value") = sResult
                    drv.Item("Low Value") = sResult
                    drv.Item("High Value") = sResult

                Else
                    drv.Item("Bin Value") = CStr(nValue)
                    drv.Item("Low Value") = CStr(fLowValue)
                    drv.Item("High Value") = CStr(fHighValue)
                End If

                drv.Item("Score") = CStr(fResult)

                ' Commits the row.
                drv.EndEdit()

                ' The result index moves only when a row was added for this input.
                n += 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Shows which calculation and target the matrix was built for; an unlisted target type leaves
    ''' the calculation label unchanged.
    ''' </summary>
    Private Sub SetupTarget(ByVal nTargetType As VTConsensusMatrixSolver80.CMatrix.enuTargetType, _
                            ByVal oStopNBar As VTBase80.CStopBase, _
                            ByVal oStopNPP As VTBase80.CStopBase)
        Select Case nTargetType
            Case VTConsensusMatrixSolver80.CMatrix.enuTargetType.ProfitPerTrade
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Profit per Trade")
            Case VTConsensusMatrixSolver80.CMatrix.enuTargetType.APR
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: APR")
            Case VTConsensusMatrixSolver80.CMatrix.enuTargetType.Direction
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Direction")
            Case VTConsensusMatrixSolver80.CMatrix.enuTargetType.SNR
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Signal To Noise Ratio")
            Case VTConsensusMatrixSolver80.CMatrix.enuTargetType.Excursion
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Excursion")
            Case VTConsensusMatrixSolver80.CMatrix.enuTargetType.Wilders
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: Wilders Risk")
            Case VTConsensusMatrixSolver80.CMatrix.enuTargetType.OmniLanguageFormula
                lblCalculation.Text = VCheck.modLocalize.TL("Calculation: OmniLanguage Formula")
            Case Else
        End Select

        ' An enabled N-bar stop takes precedence over the next-pivot stop, and the strategy-exit
        ' text is used only when neither is enabled.
        If oStopNBar.Enabled = True Then
            lblTarget.Text = VCheck.modLocalize.TL("Target: N-bars")
            lblTargetInfo.Text = VCheck.modLocalize.TL("Number of bars: " & oStopNBar.ParameterValue(0).ToString)
        ElseIf oStopNPP.Enabled = True Then
            lblTarget.Text = VCheck.modLocalize.TL("Target: Next Pivot Point")

            ' The term texts are set without TL, unlike the other labels here.
            Select Case oStopNPP.Term
                Case VTBase80.enuTerm.Short
                    lblTargetInfo.Text = "Term: Short"
                Case VTBase80.enuTerm.Medium
                    lblTargetInfo.Text = "Term: Medium"
                Case VTBase80.enuTerm.Long
                    lblTargetInfo.Text = "Term: Long"
            End Select
        Else 'OmniStop (which is a strategy exit)
            lblTarget.Text = VCheck.modLocalize.TL("Target: Srategy's Exits")
            lblTargetInfo.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Supplies the translated captions for the frames and the OK button.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraNNScore.Text = VCheck.modLocalize.TL("Consensus Score")
        fraInformation.Text = VCheck.modLocalize.TL("Consensus Matrix Information")
        cmdOK.Text = VCheck.modLocalize.TL("&OK")
    End Sub
    ''' <summary>
    ''' Exceptions are caught only when FilterNativeException accepts them, and the sData text it is
    ''' given is appended to the logged stack trace.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sData As String = String.Empty

        Try
            Me.Close()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sData)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sData, True)
        End Try
    End Sub

    Private Sub cmdReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReport.Click
        Dim sData As String = String.Empty

        Try
            Dim fInputs() As Single
            Dim bCondition() As Boolean
            Dim n As Integer

            ' The arrays hold every probe result in index order, not just those shown in the grid,
            ' and are passed with the probe's direction to the matrix report.
            ReDim fInputs(moProbe.AIResults.Count - 1)
            ReDim bCondition(moProbe.AIResults.Count - 1)
            For n = 0 To moProbe.AIResults.Count - 1
                fInputs(n) = moProbe.AIResults(n).Value
                bCondition(n) = moProbe.AIResults(n).ConditionResult
            Next

            moMatrix.DisplaySampleReport(msUniqueID, fInputs, bCondition, moProbe.LongSig)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sData)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sData, True)
        End Try
    End Sub

    ''' <summary>
    ''' Every owner-drawn cell gets its background filled. A "Long" or "Short" cell gets its icon 2
    ''' pixels in from the corner and is marked Handled so the grid does not draw the text. Other
    ''' cells are left unhandled.
    ''' </summary>
    Private Sub tdbInputs_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbInputs.OwnerDrawCell
        Dim sData As String = String.Empty

        Try
            Dim brush As New SolidBrush(e.Style.BackColor)

            e.Graphics.FillRectangle(brush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)

            If e.Text = "Long" Then
                e.Handled = True

                e.Graphics.DrawImage(moLongImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
            ElseIf e.Text = "Short" Then
                e.Handled = True

                e.Graphics.DrawImage(moShortImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
            End If

            brush.Dispose()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sData)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sData, True)
        End Try
    End Sub
End Class
