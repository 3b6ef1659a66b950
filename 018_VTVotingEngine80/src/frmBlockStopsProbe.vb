' Builds a text report for one bar under a stops block and shows it read-only with a Close button.
' The shared ProbeText gathers the report in three parts. First come the bar's date and close from
' the data provider. Next come the voted signal at that bar and every order whose span covers it,
' both from the signals object. Last are the block's own settings, taken from the execution
' structures and parameter tables. The constructor only lays out the form and passes its arguments
' straight through to ProbeText.
Option Strict On
Option Explicit On

Imports VTBase80
Imports VTUtility80

''' <summary>
''' The stops block's probe on one bar: the bar, the vote there, the trade that holds the bar
''' (entry, exit, the stop that ended it and the stop levels), and the block's entry, stop, exit and
''' re-entry settings with their parameters.
''' </summary>
Friend Class frmBlockStopsProbe
    Inherits VTBase80.frmBase

    Friend txtProbe As New TextBox
    Friend cmdClose As New Button

    Public Sub New(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByVal nRec As Integer, _
                   ByVal tEntry As CBlockStops.TypeEntryExecution, ByVal dtEntryParameters As DataTable, _
                   ByVal tExit As CBlockStops.TypeExitExecution, ByVal dtStops As DataTable, _
                   ByVal tReEntry As CBlockStops.TypeReEntryExecution, ByVal dtReEntryParameters As DataTable)
        MyBase.New()
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        MinimizeBox = False
        ClientSize = New Size(500, 420)
        txtProbe.Multiline = True
        txtProbe.ReadOnly = True
        txtProbe.ScrollBars = ScrollBars.Both
        ' Wrap is off and the font is monospaced so the 20-character label column stays aligned.
        txtProbe.WordWrap = False
        txtProbe.Font = New Font(FontFamily.GenericMonospace, 9)
        txtProbe.SetBounds(8, 8, 484, 368)
        txtProbe.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        cmdClose.SetBounds(417, 386, 75, 25)
        cmdClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdClose.DialogResult = DialogResult.Cancel
        CancelButton = cmdClose
        Controls.AddRange(New Control() {txtProbe, cmdClose})

        txtProbe.Text = ProbeText(oDP, oSignals, oPeriod, nRec, tEntry, dtEntryParameters, tExit, dtStops, tReEntry, dtReEntryParameters)
        txtProbe.Select(0, 0)
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Stops Probe")
        cmdClose.Text = TL("Close")
    End Sub

    ''' <summary>The text shown.</summary>
    Public ReadOnly Property ProbeResult() As String
        Get
            Return txtProbe.Text
        End Get
    End Property

    Friend Shared Function ProbeText(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByVal nRec As Integer, _
                                     ByVal tEntry As CBlockStops.TypeEntryExecution, ByVal dtEntryParameters As DataTable, _
                                     ByVal tExit As CBlockStops.TypeExitExecution, ByVal dtStops As DataTable, _
                                     ByVal tReEntry As CBlockStops.TypeReEntryExecution, ByVal dtReEntryParameters As DataTable) As String
        Dim oText As New System.Text.StringBuilder
        Dim anSig() As Integer = Nothing
        Dim anLong() As Short = Nothing
        Dim anShort() As Short = Nothing
        Dim aoOrders() As COrderStrategy = Nothing
        Dim nOrders As Integer
        Dim nIndex As Integer

        ' The bar lines are skipped when there is no data or nRec lies outside 0 to NumRec - 1,
        ' and the rest of the report still follows.
        If Not oDP Is Nothing AndAlso nRec >= 0 AndAlso nRec < oDP.NumRec Then
            ' The date is always written in a fixed year-month-day hour:minute form, whatever the
            ' machine's culture.
            oText.AppendLine("Bar:".PadRight(20) & nRec & "  " & oDP.Date(nRec).ToString("yyyy-MM-dd HH:mm"))
            oText.AppendLine("Close:".PadRight(20) & oDP.Close(nRec))
        End If

        If Not oSignals Is Nothing Then
            ' Asks for a range of one bar starting at nRec. Element 0 of each array is read only
            ' when at least one bar comes back.
            If oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nRec, 1, anSig, anLong, anShort) > 0 Then
                oText.AppendLine("Vote:".PadRight(20) & VoteName(anSig(0)) & "  (long " & anLong(0) & ", short " & anShort(0) & ")")
            End If
            nOrders = oSignals.GetOrders(oPeriod.Periodicity, oPeriod.Compression, aoOrders)
            For nIndex = 0 To nOrders - 1
                With aoOrders(nIndex)
                    ' A trade is listed when nRec lies between its signal entry bar and its exit
                    ' bar, both included, so the exit bar itself still shows the trade. If several
                    ' orders cover the bar, each gets its own block.
                    If .nSigEntryRec <= nRec And nRec <= .nExitRec Then
                        oText.AppendLine()
                        oText.AppendLine(CStr(IIf(.bLong, "Long trade", "Short trade")))
                        oText.AppendLine("  Entry:".PadRight(20) & .nEntryRec & "  " & .fEntryValue)
                        ' Trim drops the padding around the exit reason returned for the exit
                        ' mask.
                        oText.AppendLine("  Exit:".PadRight(20) & .nExitRec & "  " & .fExitValue & "  " & Trim(SigExitName(.nExitMask)))
                        If Not .asStops Is Nothing Then
                            ' afStopLevels is read at the same index as asStops, so the two arrays
                            ' are taken to have the same length.
                            For nStop As Integer = 0 To .asStops.Length - 1
                                oText.AppendLine(("  " & .asStops(nStop) & ":").PadRight(20) & .afStopLevels(nStop))
                            Next nStop
                        End If
                    End If
                End With
            Next nIndex
        End If

        oText.AppendLine()
        oText.AppendLine("Entry:".PadRight(20) & tEntry.mnEnterTrades.ToString & ", " & tEntry.mnExecution.ToString)
        AppendParameters(oText, dtEntryParameters, "EntryRule")
        oText.AppendLine("Exit:".PadRight(20) & tExit.mnExecution.ToString)
        If Not dtStops Is Nothing Then
            For Each oRow As DataRow In dtStops.Rows
                ' Deleted rows are skipped, since reading a deleted row's fields throws, and only
                ' enabled stops are listed.
                If oRow.RowState <> DataRowState.Deleted AndAlso CBool(oRow("Enabled")) Then
                    oText.AppendLine("Stop:".PadRight(20) & CStr(oRow("Stop")) & CStr(IIf(CBool(oRow("Optimize")), " (optimized)", "")))
                    ' Each enabled stop's parameters are its child rows through the Parameters
                    ' relation, each printed with its default value.
                    For Each oParam As DataRow In oRow.GetChildRows("Parameters")
                        oText.AppendLine(("  " & CStr(oParam("ParameterName")) & ":").PadRight(20) & CSng(oParam("DefaultValue")))
                    Next oParam
                End If
            Next oRow
        End If
        oText.AppendLine("Re-entry:".PadRight(20) & tReEntry.mnExecution.ToString)
        ' Re-entry parameters are listed only when a re-entry execution other than enuNone is set.
        If tReEntry.mnExecution <> CBlockStops.enumReEntryExecution.enuNone Then AppendParameters(oText, dtReEntryParameters, "ReEntryRule")
        Return oText.ToString
    End Function

    Private Shared Function VoteName(ByVal nSig As Integer) As String
        ' Bits are tested in order and the first match wins. For example, 3 gives Long, 6 gives
        ' Short, and 4 or 8 alone gives Exit. Zero, or any value with none of these bits set,
        ' gives None.
        If (nSig And 1) <> 0 Then Return "Long"
        If (nSig And 2) <> 0 Then Return "Short"
        If (nSig And 12) <> 0 Then Return "Exit"
        Return "None"
    End Function

    Private Shared Sub AppendParameters(ByVal oText As System.Text.StringBuilder, ByVal dtParameters As DataTable, ByVal sRuleColumn As String)
        If dtParameters Is Nothing Then Exit Sub
        ' Deleted rows are skipped, and the default value of each remaining row is printed as a
        ' Single.
        For Each oParam As DataRow In dtParameters.Rows
            If oParam.RowState <> DataRowState.Deleted Then
                oText.AppendLine(("  " & CStr(oParam("ParameterName")) & ":").PadRight(20) & CSng(oParam("DefaultValue")))
            End If
        Next oParam
    End Sub

End Class
