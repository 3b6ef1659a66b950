''' <summary>
''' A trained consensus matrix: each input's range is cut into bins (by their upper edges,
''' ascending), and each bin carries the coefficient the training gave it (the mean target of the
''' samples that fell in it). A sample's score is its coefficient rescaled over the range of all
''' coefficients to 0 - 100.
''' </summary>
Public Class CMatrix

    ''' <summary>What the matrix was trained to predict.</summary>
    Public Enum enuTargetType
        ProfitPerTrade = 0
        APR = 1
        Direction = 2
        SNR = 3
        Excursion = 4
        Wilders = 5
        OmniLanguageFormula = 6
    End Enum

    Private maafEdges()() As Single
    Private maafCoefficients()() As Single
    Private mfMinCoefficient As Single
    Private mfMaxCoefficient As Single

    ''' <summary>The bins' upper edges and coefficients, one array of each for every input.</summary>
    Public Sub New(ByVal aafEdges()() As Single, ByVal aafCoefficients()() As Single)
        maafEdges = aafEdges
        maafCoefficients = aafCoefficients
        mfMinCoefficient = Single.MaxValue
        mfMaxCoefficient = Single.MinValue
        For Each afCoefficients As Single() In aafCoefficients
            For Each fCoefficient As Single In afCoefficients
                mfMinCoefficient = Math.Min(mfMinCoefficient, fCoefficient)
                mfMaxCoefficient = Math.Max(mfMaxCoefficient, fCoefficient)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The coefficient of the bin fValue falls in for input nInput, with the bin's number and its
    ''' low and high edge (the first bin starts at the lowest value, the last takes all above).
    ''' </summary>
    Public Function GetCoefficient(ByVal nInput As Integer, ByVal fValue As Single, ByRef fLowValue As Single, ByRef fHighValue As Single, ByRef nBin As Integer) As Single
        Dim afEdges() As Single = maafEdges(nInput)
        nBin = afEdges.Length - 1
        For n As Integer = 0 To afEdges.Length - 1
            If fValue <= afEdges(n) Then
                nBin = n
                Exit For
            End If
        Next n
        fHighValue = afEdges(nBin)
        fLowValue = CSng(IIf(nBin = 0, Single.MinValue, afEdges(Math.Max(0, nBin - 1))))
        Return maafCoefficients(nInput)(nBin)
    End Function

    ''' <summary>The coefficient as a score from 0 (the lowest of the matrix) to 100 (the highest).</summary>
    Public Function RescaleScore(ByVal fCoefficient As Single) As Single
        If mfMaxCoefficient <= mfMinCoefficient Then Return 50
        Return (fCoefficient - mfMinCoefficient) / (mfMaxCoefficient - mfMinCoefficient) * 100
    End Function

    ''' <summary>
    ''' Shows, for one sample, each input's value, bin, coefficient and score and whether its
    ''' condition held, with the total score of the sample's side.
    ''' </summary>
    Public Sub DisplaySampleReport(ByVal sUniqueID As String, ByVal afInputs() As Single, ByVal abCondition() As Boolean, ByVal bLong As Boolean)
        Dim oReport As New Text.StringBuilder
        Dim fTotal As Single
        oReport.AppendLine(sUniqueID & " - " & IIf(bLong, "Long", "Short").ToString() & " sample")
        oReport.AppendLine("Input" & vbTab & "Value" & vbTab & "Bin" & vbTab & "Coefficient" & vbTab & "Score" & vbTab & "Condition")
        For n As Integer = 0 To Math.Min(afInputs.Length, maafEdges.Length) - 1
            Dim fLow As Single, fHigh As Single, nBin As Integer
            Dim fCoefficient As Single = GetCoefficient(n, afInputs(n), fLow, fHigh, nBin)
            Dim fScore As Single = RescaleScore(fCoefficient)
            fTotal += fScore
            oReport.AppendLine((n + 1).ToString() & vbTab & afInputs(n).ToString() & vbTab & nBin.ToString() & vbTab & fCoefficient.ToString() & vbTab & fScore.ToString("0.0") & vbTab & abCondition(n).ToString())
        Next n
        If afInputs.Length > 0 Then oReport.AppendLine("Score: " & (fTotal / Math.Min(afInputs.Length, maafEdges.Length)).ToString("0.0"))

        Dim frmReport As New Form With {.Text = "Sample Report", .Size = New Size(520, 360), .StartPosition = FormStartPosition.CenterScreen}
        Dim txtReport As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9), .Text = oReport.ToString()}
        frmReport.Controls.Add(txtReport)
        frmReport.Show()
    End Sub

End Class
