' Hosts a modal dialog that shows and edits the settings of a block genetic-algorithm signal
' generator: a gene collection, two stop objects, a CGeneticAlgorithm object, accuracy presets and
' a symbol filter. The caller runs Initialize before showing the form. Initialize stores these
' references, loads the gene editor and the accuracy control, fills the symbol-filter controls,
' and draws the rule, GA and fitness-curve displays. GetValues later hands the current, possibly
' replaced, objects back to the caller. The Settings and cmdEditKBs buttons open child dialogs,
' copy their results into the same fields and redraw the displays. Each display routine reads
' moGA, and the rule and GA displays also walk mcolGenes, so those fields must be set before any
' display runs.
Imports VB = Microsoft.VisualBasic
Imports System.Diagnostics
Imports System.Math
Imports System.Runtime.InteropServices
Imports VCheck.modLocalize
Imports VTBase80.modOTError
Imports VTBase80.modPrivateProfileString
Imports VTBase80.modTextFileRoutines
Imports VTUtility80.modStringUtils
Imports VTBase80.modStatusBar
Imports VTBase80.modLicense
Imports VTBase80.CMetaStrategy
Imports VTBase80.CIndicatorBase
Imports VTUtility80.modAppUtils
Imports VTUtility80.modAITypes
Imports VTGeneticAlgorithmSolver80
Imports VTGeneticAlgorithmSolver80.CGeneticAlgorithm

Partial Friend Class frmBlockGA
    Inherits VTBase80.frmBase

    ''' <summary>
    ''' Loads the form icon from the Bitmaps folder under AppPath during construction, so a missing
    ''' icon file makes creating the form throw.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Icon = New Drawing.Icon(AppPath & "\Bitmaps\VelmeVik.ico")
    End Sub

#Region "Local variables"
    '*****************************
    '* Local variables
    '*****************************
    Private ctlCurvePlot1 As New VTUtility80.ctlCurvePlot
    ''' <summary>
    ''' Path whose file name, without its extension, is given to the gene editor as a name; the full
    ''' path goes to both child dialogs.
    ''' </summary>
    Private msPath As String
    Private msUniqueID As String
  ''' <summary>
  ''' Base name that the gene editor receives with "Gene" appended, while the child dialogs receive
  ''' it unchanged.
  ''' </summary>
  Private msVBABaseName As String
    ''' <summary>
    ''' GA object read by every display routine; the Settings dialog may replace it through its
    ''' GetValues, and this form's GetValues writes the rule-number filter onto it.
    ''' </summary>
    Private moGA As CGeneticAlgorithm
    Private moStopNBar As VTBase80.CStopBase
    Private moStopNPP As VTBase80.CStopBase
  ''' <summary>
  ''' One-based Collection of TypeInput genes; the loops here count from 0 and add 1 when calling
  ''' Item.
  ''' </summary>
  Private mcolGenes As Collection
    ''' <summary>
    ''' Accuracy preset and its lookup table are kept in step with ctlGAAccuracy: they are pulled
    ''' from the control before being passed on or returned, and pushed back into it after
    ''' frmBlockGAKBEditor changes them.
    ''' </summary>
    Private mnCannedSetting As CBlockGASignals.enuCannedAccuracy
    Private matCannedSettings() As TypeGALookup
    ''' <summary>
    ''' Symbol filter received in Initialize and used only to fill the option buttons and text
    ''' boxes; GetValues builds a fresh filter from those controls instead.
    ''' </summary>
    Private mtSymbolFilter As CBlockGASignals.TypeSymbolFilter
    ''' <summary>
    ''' Long and short target strings, passed to frmBlockGASignals and replaced by its values when
    ''' that dialog returns OK.
    ''' </summary>
    Private msVBATargetLong As String
    Private msVBATargetShort As String
    Private mbSemaphore As Boolean
    ''' <summary>
    ''' Declared WithEvents so its DisplayRuleInfo event can make this form recount rules and
    ''' signals.
    ''' </summary>
    Private WithEvents ctlGAAccuracy As New ctlGAAccuracy
    Friend ctlAIEditor1 As New ctlAIEditor

#End Region

#Region "Initialize Non-Singleton Components"
    '******************************************************************
    '* Sub: Initialize Non-Singleton Components
    '******************************************************************
    Protected Overrides Sub InitializeNSComponents()
        ' Sizes each hosted control to its placeholder label, so the designer layout of those
        ' labels decides where the controls appear.
        ctlCurvePlot1.SetControlSize(lblctlCurvePlot1)
    ctlAIEditor1.SetControlSize(lblctlAIEditor)
    ctlGAAccuracy.SetControlSize(lblctlGAAccuracy)
    End Sub

#End Region

#Region "Translate form"
    '******************************************************************
    '* SUB: Translate form
    '******************************************************************
    Protected Overrides Sub TranslateForm()

        ' Every caption and tooltip passes through TL so it follows the active language; an
        ' ampersand marks the access key.
        Me.Text = TL("Genetic Algorithm")
        fraSymbolFilter.Text = TL("Generate Signals for:")
        fraSignalsPerBar.Text = TL("Signals / Bar / 1000 Symbols")
        fraGAInfo.Text = TL("GA Information")
        fraFitnessResults.Text = TL("Fitness Results")
        optSymbolFilterAll.Text = TL("All Symbols")
        optSymbolFilterCommodityGroup.Text = TL("Commodity Group:")
        optSymbolFilterList.Text = TL("Specific Symbols:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        cmdEditSettings.Text = TL("&Settings")
        cmdInfo.Text = TL("&Update")

        ToolTip1.SetToolTip(optSymbolFilterAll, TL("GA generates signals for all symbols."))
        ToolTip1.SetToolTip(optSymbolFilterCommodityGroup, TL("GA generates signals for futures contracts in this commodity group."))
        ToolTip1.SetToolTip(optSymbolFilterList, TL("GA generates signals for symbols in this list, or for futures contracts with these commodity bases."))
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmdEditSettings, TL("Edit the settings of the Genetic Algorithm."))
        ToolTip1.SetToolTip(cmdInfo, TL("Update the displayed information"))

    End Sub

#End Region

#Region "Event Listeners"
    '******************************************************************
    '* SUB: Evemt Listeners
    '******************************************************************

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sProcName As String = String.Empty

        Try
            ' In read-only mode the result is Cancel, so nothing is stored. Otherwise, input that
            ' fails ValidateInput keeps the dialog open, and only valid input returns OK. Setting
            ' DialogResult on a modal form also closes it.
            If mbBlockReadOnly Then
                'none of the changes made are stored
                DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If

            If ctlGAAccuracy.ValidateInput() = False Then Exit Sub

            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sProcName)
            ' The When clause catches and logs only exceptions for which FilterNativeException
            ' returns True; any other exception passes up to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    Private Sub frmBlockGA_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sProcName As String = String.Empty

        Try
            ' In read-only mode cmdOK is captioned Cancel and stands in for the hidden Cancel
            ' button, and both editing buttons are hidden.
            If mbBlockReadOnly Then
                cmdOK.Text = TL("Cancel")
                cmdCancel.Visible = False
                cmdEditKBs.Visible = False
                cmdEditSettings.Visible = False
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sProcName As String = String.Empty

        Try
            ' Closing a modal form this way leaves its result as Cancel.
            Me.Close()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub


    Private Sub cmdEditSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditSettings.Click
        Dim sProcName As String = String.Empty

        Try
            Dim fc As frmBlockGASignals
            Dim bChangesMade As Boolean

            ' The child dialog gets the current references and the read-only flag. On OK, its
            ' GetValues writes the edited objects back into these fields, and that may replace
            ' moGA, the stops and the gene collection.
            fc = New frmBlockGASignals
            fc.BlockReadOnly = mbBlockReadOnly
            fc.Initialize(msPath, msUniqueID, mcolGenes, moStopNBar, moStopNPP, moGA, msVBABaseName, msVBATargetLong, msVBATargetShort)
            bChangesMade = (fc.ShowDialog() = System.Windows.Forms.DialogResult.OK)

            If bChangesMade Then
                fc.GetValues(mcolGenes, moStopNBar, moStopNPP, moGA, msVBATargetLong, msVBATargetShort)
        ' The gene editor and the displays are rebuilt after the fields change, because they read
        ' the updated moGA and mcolGenes.
        ctlAIEditor1.Initialize(mcolGenes, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", True, enuAIType.enuAutomatedStrategyFinder, False, True, False, Nothing)
        DisplayRuleInfo()
                DisplayGAInfo()
                DisplayCurves()
            End If

            fc.Dispose()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    Private Sub cmdEditKBs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditKBs.Click
        Dim sProcName As String = String.Empty

        Try
            Dim nNumRulesLong As Integer
            Dim nNumRulesShort As Integer
            Dim bHasWFOData As Boolean
      Dim bMayHaveTrainingData As Boolean
      Dim bMayHaveWFOData As Boolean

            ' This CheckKBs overload reports whether trained data may exist; only
            ' bMayHaveTrainingData is passed on to the editor.
            moGA.CheckKBs(bMayHaveTrainingData, bMayHaveWFOData, bHasWFOData)

      Dim bEnableDisableGenesTab As Boolean

      ' Pulls the accuracy control's current values first, so edits made there reach the editor
      ' even though GetValues has not been called yet.
      ctlGAAccuracy.GetValues(mnCannedSetting, matCannedSettings)

      ' The editor's genes tab is enabled only for the APR, hit-rate and PPT fitness types.
      bEnableDisableGenesTab = (moGA.FitnessType = CGeneticAlgorithm.enuFitnessType.enuAPRFit _
                                Or moGA.FitnessType = CGeneticAlgorithm.enuFitnessType.enuHitRateFit _
                                Or moGA.FitnessType = CGeneticAlgorithm.enuFitnessType.enuPPTFit)

            Dim fc As New frmBlockGAKBEditor(mcolGenes, msPath, _
                                             msUniqueID, bMayHaveTrainingData, _
                                             msVBABaseName, _
                                             moGA.Discretization, moGA.ConstraintMinNumActiveGenes, _
                                             mnCannedSetting, matCannedSettings, _
                                             bEnableDisableGenesTab)
            fc.ShowDialog()
            ' Values are read back whatever the dialog result, so the genes and accuracy settings
            ' take the editor's state even when it was not closed with OK.
            fc.GetValues(mcolGenes, mnCannedSetting, matCannedSettings)
            fc.Dispose()
      ctlAIEditor1.Initialize(mcolGenes, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", True, enuAIType.enuAutomatedStrategyFinder, False, True, False, Nothing)
      ' Reloads the accuracy control with the values the editor returned, so the control and the
      ' fields agree again.
      ctlGAAccuracy.Initialize(mnCannedSetting, matCannedSettings)

            DisplayRuleInfo()
            DisplayGAInfo()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

  Private Sub cmdInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInfo.Click
    Dim sProcName As String = String.Empty

    Try
      ' Recounts rules and signals using the accuracy control's current filter.
      DisplayRuleInfo()

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sProcName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
    End Try
  End Sub

  Private Sub frmBlockGA_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
    ' Static keeps the typed key names between KeyUp events for this form instance.
    Static sKeyPressed As String

    Dim sProcName As String = String.Empty

    Try
      ' Key names are appended only while Control, Alt and Shift are all held, and any other key
      ' state clears the buffer. Holding all three and typing R, U, L, E builds "RULE", compared
      ' without case, which toggles the rule-number box that GetValues reads. A different key
      ' typed first, as in XRULE, prevents a match until the buffer is cleared.
      If e.Control And e.Alt And e.Shift Then
        sKeyPressed = sKeyPressed & e.KeyCode.ToString

        If StrComp(sKeyPressed, "RULE", vbTextCompare) = 0 Then
          'Crtl-alt-shift-R typed
          txtRuleFilter.Visible = Not txtRuleFilter.Visible
          sKeyPressed = ""
          Exit Sub
        End If
      Else
        sKeyPressed = ""
      End If

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sProcName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
    End Try
  End Sub
#End Region

#Region "Event Listeners Auxillary Classes"
    '******************************************************************
    '* SUB: Evemt Listeners Auxillary Classes
    '*      These event Listeners are for auxillary classes that frmBlock
    '*      can reuce to implement it's controls
    '******************************************************************

    Private Sub ctlGAAccuracy_DisplayRuleInfo() Handles ctlGAAccuracy.DisplayRuleInfo
    ' Raised by the accuracy control, so changing its selection refreshes the signal counts.
    Dim sProcName As String = String.Empty

    Try
      DisplayRuleInfo()

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sProcName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
    End Try
    End Sub

#End Region

#Region "Initialize"
    '******************************************************************
    '* SUB: Initialize
    '******************************************************************
    Public Sub Initialize(ByVal sPath As String, _
                          ByVal sUniqueID As String, _
                          ByVal nCannedSetting As CBlockGASignals.enuCannedAccuracy, _
                          ByVal atCannedSettings() As TypeGALookup, _
                          ByVal tSymbolFilter As CBlockGASignals.TypeSymbolFilter, _
                          ByVal colGenes As Collection, _
                          ByVal oStopNBar As VTBase80.CStopBase, _
                          ByVal oStopNPP As VTBase80.CStopBase, _
                          ByVal oGA As CGeneticAlgorithm, _
                         ByVal sVBABaseName As String, _
                          ByVal sVBATargetLong As String, _
                          ByVal sVBATargetShort As String)

        ' Fields are stored first because the gene editor, InitSymbolFilter and the display
        ' routines read them. The Collection and the settings array are kept as references, not
        ' copies, so changes made through this form act on the caller's objects too.
        msPath = sPath
        msUniqueID = sUniqueID
    msVBABaseName = sVBABaseName
    msVBATargetLong = sVBATargetLong
        msVBATargetShort = sVBATargetShort

    mnCannedSetting = nCannedSetting
    matCannedSettings = atCannedSettings
        mtSymbolFilter = tSymbolFilter
        moGA = oGA
        moStopNBar = oStopNBar
        moStopNPP = oStopNPP

  ctlAIEditor1.Initialize(colGenes, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", True, enuAIType.enuAutomatedStrategyFinder, False, True, False, Nothing)
    ctlGAAccuracy.Initialize(nCannedSetting, atCannedSettings)

        ' mcolGenes must be set before the display calls below, which iterate it.
        mcolGenes = colGenes

        ' InitSymbolFilter fills the controls that GetSymbolFilterValues reads back when GetValues
        ' runs.
        InitSymbolFilter()
        DisplayRuleInfo()
        DisplayGAInfo()
        DisplayCurves()

    End Sub
#End Region

#Region "GetValues"
    '******************************************************************
    '* SUB: GetValues
    '******************************************************************
    Public Sub GetValues(ByRef nCannedSetting As CBlockGASignals.enuCannedAccuracy, _
                         ByRef atCannedSettings() As TypeGALookup, _
                         ByRef tSymbolFilter As CBlockGASignals.TypeSymbolFilter, _
                         ByRef colGenes As Collection, _
                         ByRef oStopNBar As VTBase80.CStopBase, _
                         ByRef oStopNPP As VTBase80.CStopBase, _
                         ByRef oGA As CGeneticAlgorithm, _
                         ByRef sVBATargetLong As String, _
                         ByRef sVBATargetShort As String)

        ' Returns the current field references, so objects replaced by frmBlockGASignals reach the
        ' caller. The returned GA object is moGA, which also receives the rule filter below.
        colGenes = mcolGenes
        oStopNBar = moStopNBar
        oStopNPP = moStopNPP
        oGA = moGA
        sVBATargetLong = msVBATargetLong
        sVBATargetShort = msVBATargetShort

    ' Refreshes the accuracy fields from the control before returning them, so edits made directly
    ' in ctlGAAccuracy are included.
    ctlGAAccuracy.GetValues(mnCannedSetting, matCannedSettings)
    atCannedSettings = matCannedSettings
    nCannedSetting = mnCannedSetting

        ' The symbol filter is rebuilt from the controls, not copied from mtSymbolFilter.
        GetSymbolFilterValues(tSymbolFilter)

        ' A number outside Integer range clears the filter. IsNumeric accepts decimals and signs,
        ' and CInt rounds, so "2.5" gives 2. An empty or non-numeric box clears the filter on
        ' every call.
        If txtRuleFilter.Text.Trim.Length > 0 AndAlso IsNumeric(txtRuleFilter.Text.Trim()) AndAlso Abs(CDbl(txtRuleFilter.Text.Trim())) <= Integer.MaxValue Then
            oGA.FilterRuleNumber = CInt(txtRuleFilter.Text.Trim)
            oGA.FilterRuleNumberEnabled = True
        Else
            oGA.FilterRuleNumber = 0
            oGA.FilterRuleNumberEnabled = False
        End If


    End Sub
    ''' <summary>
    ''' Builds the symbol filter from the option buttons and text boxes. The first checked option
    ''' wins in the order All, commodity group, list, and none checked falls back to All. The group
    ''' text and the list entries are stored in every mode, so switching options keeps both.
    ''' </summary>
    Private Sub GetSymbolFilterValues(ByRef tSymbolFilter As CBlockGASignals.TypeSymbolFilter)

        Dim asNewCommodites() As String
        Dim i As Integer
        Dim iActualCount As Integer

        Select Case True
            Case optSymbolFilterAll.Checked
                tSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterAll

            Case optSymbolFilterCommodityGroup.Checked
                tSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterCommodityGroup

            Case optSymbolFilterList.Checked
                tSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterSymbolList

            Case Else
                tSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterAll

        End Select

        ' The group name is trimmed and upper-cased, so "  energy " is stored as "ENERGY".
        tSymbolFilter.sCommodityGroup = txtCommodityGroup.Text.Trim.ToUpper

        If Len(txtSymbolList.Text.Trim.Length) > 0 Then
            ' Converts CRLF to CR so each line splits on a single character; blank lines are then
            ' skipped. Example: a box holding " es", an empty line and "nq" splits into three
            ' entries, keeps ES and NQ, and stores a count of 2.
            asNewCommodites = txtSymbolList.Text.Replace(vbCrLf, vbCr).Split(vbCr)
            ' The array is sized one slot larger than the line count and then cut to the kept
            ' count by the ReDim Preserve below; if every line is blank, that leaves an empty
            ' array and a count of zero.
            ReDim tSymbolFilter.asCommodities(0 To asNewCommodites.Length)
            iActualCount = 0
            For i = 0 To asNewCommodites.Length - 1
                If asNewCommodites(i).Trim.Length > 0 Then
                    tSymbolFilter.asCommodities(iActualCount) = asNewCommodites(i).Trim.ToUpper
                    iActualCount += 1
                End If
            Next i
            ReDim Preserve tSymbolFilter.asCommodities(0 To iActualCount - 1)
            ' Sorted with the default string comparison, so the stored list and its later display
            ' in InitSymbolFilter follow sorted order rather than typing order.
            System.Array.Sort(tSymbolFilter.asCommodities)
            tSymbolFilter.nNumCommodities = tSymbolFilter.asCommodities.Length
        Else
            tSymbolFilter.nNumCommodities = 0
        End If

    End Sub

#End Region

#Region "InitSymbolFilter"
    '******************************************************************
    '* SUB: InitSymbolFilter
    '******************************************************************
    Private Sub InitSymbolFilter()
        ' Each option button is set from the stored filter mode; an unknown mode leaves all three
        ' unchecked, which GetSymbolFilterValues reads as All.
        optSymbolFilterAll.Checked = (mtSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterAll)
        optSymbolFilterCommodityGroup.Checked = (mtSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterCommodityGroup)
        optSymbolFilterList.Checked = (mtSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterSymbolList)

        txtCommodityGroup.Text = mtSymbolFilter.sCommodityGroup
        ' The list box is written only when the filter holds entries, so otherwise it keeps its
        ' designer text.
        If mtSymbolFilter.nNumCommodities > 0 Then
            txtSymbolList.Text = String.Join(vbCrLf, mtSymbolFilter.asCommodities)
        End If
    End Sub
#End Region

#Region "DisplayGAInfo"
    '******************************************************************
    '* SUB: DisplayGAInfo
    '******************************************************************
    Private Sub DisplayGAInfo()
        ' Fills the long and short information labels. Once the GA may have training or WFO data,
        ' it shows the descriptions from CheckKBs plus the disabled-gene lists. Before that, it
        ' states either that samples were collected or how many chromosome configurations are
        ' possible.
        Dim bHasTrainingData As Boolean
        Dim bHasWFOData As Boolean
    Dim bMayHaveTrainingData As Boolean
    Dim bMayHaveWFOData As Boolean
        Dim nMaxPermutations As Double
        Dim nGene As Integer
    Dim clsGene As TypeInput
        Dim sNoLong As String
        Dim sNoShort As String
        Dim sNoneActive As String
        Dim nNumNoLong As Integer
        Dim nNumNoShort As Integer
        Dim nNumNoneActive As Integer
        Dim bHasBoth As Boolean
    Dim sLongDescription As String
    Dim sShortDescription As String
    Dim sShortMsg As String
    Dim sVBAFunc As String

    sNoLong = ""
        sNoShort = ""
        moGA.CheckKBs(bMayHaveTrainingData, bMayHaveWFOData, bHasTrainingData, sLongDescription, sShortDescription, sVBAFunc)

        ' A gene whose type is anything but sell is listed when disabled for long, and one whose
        ' type is anything but buy when disabled for short. The numbers are 1-based collection
        ' positions: genes 2 and 5 disabled for long give "Disabled genes: 2, 5."
        For nGene = 0 To mcolGenes.Count - 1
            clsGene = mcolGenes.Item(nGene + 1)

            If clsGene.nSignal <> enuAISignalType.enuAISignalTypeSell Then
                If clsGene.bDisabledLong Then
                    If sNoLong.Length = 0 Then
                        sNoLong = sNoLong & "Disabled genes: "
                    End If
                    sNoLong = sNoLong & CStr(nGene + 1) & ", "
                End If
            End If
            If clsGene.nSignal <> enuAISignalType.enuAISignalTypeBuy Then
                If clsGene.bDisabledShort Then
                    If sNoShort.Length = 0 Then
                        sNoShort = sNoShort & "Disabled genes: "
                    End If
                    sNoShort = sNoShort & CStr(nGene + 1) & ", "
                End If
            End If
        Next nGene

        ' Replaces the trailing comma with a period. Only the long list gets a line break, which
        ' separates it from the VBA function text added after it.
        If sNoLong.EndsWith(", ") Then
            sNoLong = sNoLong.Substring(0, sNoLong.Length - 2)
            sNoLong &= "." & vbCrLf
        End If
        If sNoShort.EndsWith(", ") Then
            sNoShort = sNoShort.Substring(0, sNoShort.Length - 2)
            sNoShort &= "."
        End If

        If bMayHaveTrainingData Or bMayHaveWFOData Then
            lblInformationLong.Text = sLongDescription & sNoLong & sVBAFunc
            lblInformationShort.Text = sShortDescription & sNoShort
        Else
            lblInformationShort.Text = ""

            If bHasTrainingData Then
                lblInformationLong.Text = TL("The Genetic Algorithm has not been run yet." & vbCrLf & "Data samples were collected.")
            Else
                ' The count is a Double because the product of per-gene choices grows quickly with
                ' the number of genes.
                nMaxPermutations = CalculatePermutations()
                lblInformationLong.Text = TL("The Genetic Algorithm has not been run yet." & vbCrLf & vbCrLf & "There are %1 possible chromosome configurations.", nMaxPermutations)
            End If
        End If
    ' cmdEditKBs appears only when data may exist and moGA.DontCare is set.
    cmdEditKBs.Visible = (bMayHaveTrainingData Or bMayHaveWFOData) And moGA.DontCare

    End Sub
    ''' <summary>
    ''' Multiplies the number of choices per gene: 2 for scale, 3 for percent and
    ''' moGA.Discretization for price or value, each plus one when DontCare is on; any other type
    ''' contributes a factor of 1. Example: with DontCare on, Discretization 5 and genes scale,
    ''' price and percent, the result is 3 × 6 × 4 = 72. An empty collection returns 0 rather than
    ''' 1.
    ''' </summary>
    Private Function CalculatePermutations() As Double
    Dim nPermutations As Double = 1
        Dim nNumBins As Integer
        Dim nNumInputs As Integer
        Dim nGene As Integer
        Dim iRange As Integer
    Dim clsGene As TypeInput

    ' IIf returns an Object, so CInt turns the chosen 1 or 0 back into an Integer.
    nNumBins = CInt(IIf(moGA.DontCare, 1, 0))
        nNumInputs = mcolGenes.Count
    If nNumInputs = 0 Then Return 0
    For nGene = 1 To nNumInputs
      clsGene = mcolGenes.Item(nGene)

      Select Case clsGene.nType
        Case enuAIMeasurementType.enuScale
          nPermutations = nPermutations * (2 + nNumBins)

        Case enuAIMeasurementType.enuPrice, _
                 enuAIMeasurementType.enuValue
          nPermutations = nPermutations * (moGA.Discretization + nNumBins)

        Case enuAIMeasurementType.enuPercent
          nPermutations = nPermutations * (3 + nNumBins)

      End Select
    Next nGene
    Return nPermutations
  End Function
#End Region

#Region "DisplayRuleInfo"
    '******************************************************************
    '* SUB: DisplayRuleInfo
    '******************************************************************
    Private Sub DisplayRuleInfo()
        ' Builds filters from the disabled genes, asks CheckKBs for rule and signal counts under
        ' the accuracy filter, and writes a summary to lblSignalsPerBar; cmdInfo is enabled only
        ' when either data flag is set.
        Dim bHasTrainingData As Boolean
        Dim bHasWFOData As Boolean
        Dim bHasTestData As Boolean
        Dim nLongFound As Integer
        Dim nLongSamples As Integer
        Dim nShortFound As Integer
        Dim nShortSamples As Integer
        Dim nSamplesPerBar As Integer
        Dim nNumSymbols As Integer
        Dim nCount As Integer
        Dim nCount2 As Integer
        Dim sMessage As String
    Dim sLongGeneFilter As String
    Dim sShortGeneFilter As String
    Dim i As Integer
    Dim tGAFilter As TypeGALookup

        sMessage = ""

    ' The accuracy filter is read on every call, so the counts follow the control's current
    ' selection.
    ctlGAAccuracy.GetFilterValues(tGAFilter, False)

    Dim clsGene As TypeInput
    sLongGeneFilter = ""
    sShortGeneFilter = ""
    ' Gene numbers in each filter count only the genes that can take that side, unlike the
    ' collection positions shown by DisplayGAInfo. Example: with a sell-only gene first, then two
    ' genes for both sides where the third is disabled for long, the long filter is "Gene2 = -1"
    ' because the sell-only gene is skipped.
    For i = 0 To mcolGenes.Count - 1
      clsGene = mcolGenes.Item(i + 1)
      If clsGene.nSignal <> enuAISignalType.enuAISignalTypeSell Then

        If clsGene.bDisabledLong Then sLongGeneFilter &= "Gene" & (nCount + 1) & " = -1 AND "
        nCount += 1
      End If
      If clsGene.nSignal <> enuAISignalType.enuAISignalTypeBuy Then
        If clsGene.bDisabledShort Then
          sShortGeneFilter = sShortGeneFilter & "Gene" & (nCount2 + 1) & " = -1 AND "
        End If
        nCount2 += 1
      End If
    Next i

    ' Removes the final five-character " AND ", so one disabled gene yields "GeneN = -1" and none
    ' yields an empty filter.
    If sLongGeneFilter.EndsWith(" AND ") Then sLongGeneFilter = sLongGeneFilter.Substring(0, sLongGeneFilter.Length - 5)
    If sShortGeneFilter.EndsWith(" AND ") Then sShortGeneFilter = sShortGeneFilter.Substring(0, sShortGeneFilter.Length - 5)

    moGA.CheckKBs(tGAFilter, sLongGeneFilter, sShortGeneFilter, _
            nNumSymbols, bHasTrainingData, nLongSamples, nLongFound, _
                  bHasWFOData, nShortSamples, nShortFound)

        ' In this summary the first data flag from CheckKBs controls the long section and the
        ' second controls the short section.
        If bHasTrainingData Or bHasWFOData Then
            If bHasTrainingData Then
                sMessage = sMessage & TL("Long Signals\nNumber of rules: %1", nLongSamples)
                If nNumSymbols > 0 Then
                    ' Signals are scaled per 1000 symbols to match the frame caption. For example,
                    ' 5 found across 2000 symbols gives 2.5, which CInt rounds to the even value
                    ' 2. The division is skipped when nNumSymbols is 0.
                    sMessage = sMessage & vbCrLf & TL("Number of signals: %1", CInt((nLongFound / nNumSymbols) * 1000))
                End If
            Else
                sMessage = sMessage & TL("No rules for Long Signals.")
            End If
            sMessage = sMessage & vbCrLf & vbCrLf
            If bHasWFOData Then
                sMessage = sMessage & TL("Short Signals\nNumber of rules: %1", nShortSamples)
                If nNumSymbols > 0 Then
                    sMessage = sMessage & vbCrLf & TL("Number of signals: %1", CInt((nShortFound / nNumSymbols) * 1000))
                End If
            Else
                sMessage = sMessage & TL("No rules for Short Signals.")
            End If
        Else
            sMessage = TL("The GA has not been trained yet.")
        End If
        cmdInfo.Enabled = (bHasTrainingData Or bHasWFOData)
        lblSignalsPerBar.Text = sMessage

    End Sub

#End Region

#Region "DisplayCurves"
    '******************************************************************
    '* SUB: DisplayCurves
    '******************************************************************
    Private Sub DisplayCurves()

        ' Draws the long and short fitness histories from moGA.GetFitness, titled by the numeric
        ' fitness type 0 to 6; any other value is titled "?".
        Dim sTitle As String
        Dim nLongData() As Single
        Dim nShortData() As Single
        Dim nLongX() As Single = Nothing
        Dim nShortX() As Single = Nothing
    Dim nLongTics() As Integer
    Dim nShortTics() As Integer
    Dim iNumLongData As Integer
    Dim iNumLongTics As Integer
    Dim iNumShortData As Integer
        Dim iNumShortTics As Integer

        Select Case moGA.FitnessType
            Case 0
                sTitle = TL("Profit per Trade")
            Case 1
                sTitle = TL("APR")
            Case 2
                sTitle = TL("Hit Rate")
            Case 3
                sTitle = TL("Signal To Noise Ratio")
            Case 4
                sTitle = TL("Profit vs.Excursion")
            Case 5
                sTitle = TL("Signal vs. Wilders Risk")
            Case 6
                sTitle = TL("OmniLanguage Formula")
            Case Else
                sTitle = "?"
        End Select

        moGA.GetFitness(iNumLongData, nLongTics, nLongData, iNumShortData, nShortTics, nShortData)
    ' The plot takes Single X values, so the Integer tics are copied into new Single arrays with
    ' widening conversion; a tic array of Nothing leaves its X array as Nothing.
    If nLongTics IsNot Nothing Then
      ReDim nLongX(nLongTics.Length - 1)
      nLongTics.CopyTo(nLongX, 0)
    End If

    If nShortTics IsNot Nothing Then
      ReDim nShortX(nShortTics.Length - 1)
      nShortTics.CopyTo(nShortX, 0)
    End If

        ' The "Not Yet Trained" label is centered only when neither side has any data points.
        ctlCurvePlot1.CenterLabel = Not (iNumLongData > 0 Or iNumShortData > 0)
        ctlCurvePlot1.LabelMessage = "Not Yet Trained"
        ctlCurvePlot1.Initialize(sTitle, TL("Rules Found"), TL("Iterations"), 0, False, _
                                 iNumLongData, Nothing, nLongX, nLongData, _
                                 iNumShortData, nShortX, nShortData, False)
        ctlCurvePlot1.Refresh()

    End Sub

#End Region

End Class
