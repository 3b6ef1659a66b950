Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80

''' <summary>
''' The ComClass IDs are the class, interface and events GUIDs. COM clients registered against these
''' IDs stop working if they change.
''' </summary>
<ComClass("3AEA4A1B-779A-4FE8-8DD8-2FC47BF598C9", "524EFF35-3C81-43C8-837C-D4D64B51B69B", "51217ACA-F964-4A5B-BD0E-8C990AE79158")> _
Public Class CIDE
    Implements IDisposable

    ''' <summary>
    ''' One error entry per script. sName is a file name that DeleteFailedScripts passes to
    ''' DeleteScript.
    ''' </summary>
    Public Structure VBAErrorMsg
        Dim sName As String
        Dim nLine As Integer
        Dim sDescription As String
    End Structure
    ''' <summary>
    ''' Names and separators of the "FileName: x; Line: n;" form used in build and runtime messages.
    ''' </summary>
    Public Const sERRORFILENAME As String = "FileName"
    Public Const sERRORLINE As String = "Line"
    Public Const sERRORITEMSEP As String = ";"
    Public Const sERRORVALUESEP As String = ":"
    ''' <summary>
    ''' GetVBAProgID prepends these prefixes to a script's base name; the trailing dot separates
    ''' prefix and name.
    ''' </summary>
    Public Const VBAINDICATORID As String = "VBAIndicator."
    Public Const VBASYSTEMID As String = "VBASystem."
    Public Const VBASTOPID As String = "VBAStop."
    Public Const VBAFILTERID As String = "VBAFilter."
    Public Const VBAMEASUREMENTID As String = "VBAMeasurement."
    ''' <summary>
    ''' Module name prefix for translated scripts. ParseScript and GetVBAArgType must use the same
    ''' prefix.
    ''' </summary>
    Public Const MODULEPREFIX As String = "_mod"

    ''' <summary>
    ''' These paths are relative to AppPath(). The leading backslash lets them be joined by plain
    ''' concatenation.
    ''' </summary>
    Public Const VBA_DIRECTORY As String = "\VBA"
    Public Const VBA_EXTENSION As String = ".txt"
    Public Const VBNET_EXTENSION As String = ".vb"
    ''' <summary>
    ''' Temp holds parsed scripts and numbered DLL and PDB builds. It is wiped on a full build or a
    ''' version change and refilled by later builds.
    ''' </summary>
    Friend Const VBA_TEMPDIRECTORY As String = "\Temp"
    Friend Const VBA_STRATEGIES As String = "\Strategies"
    Friend Const VBA_LISTS As String = "\Lists"
    Friend Const VBA_COLORCHARTS As String = "\ColorCharts"
    Friend Const VBA_TRADEPLANS As String = "\TradePlans"
    Friend Const VBA_SETUPS As String = "\Setups"
    Friend Const VBA_OPTIONTARGETS As String = "\OptionTargets"
    Friend Const VBA_TRADESCOPES As String = "\TradeScopes"

    ''' <summary>
    ''' States of the decoder in RestoreFromUniqueVBAIdentifier.
    ''' </summary>
    Private Enum enuVBAIdentifierState
        enuNone = 0
        enuCharDigit = 1
        enuUnderscore = 2
        enuCharCode = 3
    End Enum

    ''' <summary>
    ''' Project name of the global scripts, also used as a section name in the stats file.
    ''' </summary>
    Private Const msGLOBAL As String = "Global"
    '  Prefix used to identify application VBA temp files
    Friend Const PREFIX As String = "tmpVBA"
    '  Collection of all Visual Basic Compilers, indexed by Path (sScriptDirectory)
    Private mcolVBCompilers As SortedList(Of String, CVBCompiler)

    '  Collection of objects that need to be notified when a VBA file associated with
    '  their script type gets changed/created/Deleted
    Private mcolCompileNotification As Hashtable
    ''' <summary>
    ''' Last notification ID handed out. It only increases.
    ''' </summary>
    Private mnNotifyUniqueID As Integer
    Friend WithEvents mfrmIDE As frmIDE
    Private moListener As CListener
    ''' <summary>
    ''' Runtime listeners keyed by unique ID, so iteration follows registration order.
    ''' </summary>
    Private mcolNotify As SortedList(Of Integer, IOTVBAScriptNotify)
    ''' <summary>
    ''' For each parsed file name, the parser's line map, which AddRuntimeError uses to turn
    ''' generated line numbers into script lines.
    ''' </summary>
    Private moHashNameLineTable As Dictionary(Of String, SortedList(Of Integer, Integer))

    ''' <summary>
    ''' INI file with the build stats. Its sections are project names plus Global, SDKWrapper and
    ''' _General_.
    ''' </summary>
    Private Shared msStatsFile As String
    ''' <summary>
    ''' Projects whose older numbered builds were already removed this session.
    ''' </summary>
    Private mcolProjectsCleanup As Specialized.StringCollection

    ''' <summary>
    ''' Creates the program's IDE (goIDE): its editor form, the listener that shows the scripts'
    ''' DebugMsg output there, and the build stats file, which lives in the Temp directory with the
    ''' builds it describes (a full build or a version change deletes it with them).
    ''' </summary>
    Public Sub New()
        msStatsFile = AppPath() & VBA_DIRECTORY & VBA_TEMPDIRECTORY & "\VBAStats.ini"
        mcolVBCompilers = New SortedList(Of String, CVBCompiler)(StringComparer.CurrentCultureIgnoreCase)
        mcolCompileNotification = New Hashtable
        mcolNotify = New SortedList(Of Integer, IOTVBAScriptNotify)
        moHashNameLineTable = New Dictionary(Of String, SortedList(Of Integer, Integer))(StringComparer.OrdinalIgnoreCase)
        mcolProjectsCleanup = New Specialized.StringCollection
        mfrmIDE = New frmIDE
        moListener = New CListener(mfrmIDE)
        VTLanguage80._modMain._Initialize(moListener)
        goIDE = Me
    End Sub

    '******************************************************************************
    '* Method:      InitCompileGlobals
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Update the installed scripts, clean up the temp directory if the
    '*              version has changed, and compile the global scripts.
    '*
    '* Parameters:
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:     Boolean  SUCCESS/FAILURE
    '*
    '*
    '******************************************************************************
    Public Function InitCompileGlobals() As Boolean
        Dim sNativeStackTrace As String = String.Empty
        Dim bRetVal As Boolean
        Dim sAssemblyPath As String
        Try

            '  Always check for updates to scripts
            UpdateDalrizaScripts()

            '  Delete cached compile files if the version has changed
            '  This will force a full compile on startup to ensure that
            '  all dlls are in sync with all scripts
            If System.IO.Directory.Exists(AppPath() & VBA_DIRECTORY & "\Temp") Then
                ' On a version change, all temp DLLs, parsed scripts and the stats file are
                ' removed, so no build from the old version is reused.
                If VersionChanged() Then
                    goProcess.ProcessMajor = "Cleaning up temporary files..."
                    ' Remove all file from the temp directory
                    DeleteAllVBAFiles(AppPath() & VBA_DIRECTORY & "\Temp", "*", True)
                    ' This must run after DeleteAllVBAFiles, which deletes the stats file along
                    ' with the temp files. Writing the version first would lose it, and the
                    ' cleanup would run on every start.
                    UpdateVersion()
                    goProcess.ProcessMajor = ""
                End If
            End If

            ' enuTemplates builds the global group and then every custom project. sAssemblyPath
            ' only receives the error log text.
            bRetVal = Compile(enuVBACompileProject.enuTemplates, "", False, False, False, False, Nothing, sAssemblyPath)
            Return bRetVal

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try

    End Function

    '******************************************************************************
    '* Method:      Dispose
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Dispose IDE
    '*
    '* Parameters:
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Nothing
    '*
    '******************************************************************************
    Public Sub Dispose() Implements IDisposable.Dispose

        Dim sNativeStackTrace As String = String.Empty
        Try

            VTLanguage80._modMain._Terminate()
            ' The compiler and listener collections are replaced with empty ones instead of
            ' Nothing, so later loops over them run zero times. mcolCompileNotification is cleared
            ' to Nothing instead.
            mcolVBCompilers = New SortedList(Of String, CVBCompiler)(StringComparer.CurrentCultureIgnoreCase)
            mcolCompileNotification = Nothing
            moListener.Dispose()
            moListener = Nothing
            mcolNotify = New SortedList(Of Integer, IOTVBAScriptNotify)
            ' goIDE is cleared before the form is disposed, so GetInstance returns Nothing from
            ' this point on.
            goIDE = Nothing
            mfrmIDE.Dispose()
            mfrmIDE = Nothing

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Sub

    Private Function DumpNotifyObjects() As Boolean
        '  DEBUG CODE
        Dim oObj As ICompileNotification
        For Each oObj In mcolCompileNotification.Values
        Next
        Return True
    End Function

    ''' <summary>
    ''' Count of registered compile-notification objects. After Dispose the collection is Nothing.
    ''' </summary>
    Public Function NumNotifyObjects() As Integer
        Dim sNativeStackTrace As String = String.Empty

        Try
            Return mcolCompileNotification.Count
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds a text dump of each registered compile-notification object: its name and key,
    ''' followed by the stack trace it reports.
    ''' </summary>
    Public Function NotifyObjectsStackTrace() As String
        Dim sNativeStackTrace As String = String.Empty
        Dim sTrace As String
        Dim oNotify As ICompileNotification

        Try
            sTrace = ""
            For Each oNotify In mcolCompileNotification.Values
                ' Assumes every registered ICompileNotification is also a CPlottableBase; any
                ' other object makes the cast throw.
                sTrace = sTrace & "--- " & CType(oNotify, CPlottableBase).Name & "; " & oNotify.Key() & " ---------------------------------------" & vbCrLf & oNotify.StackTrace() & vbCrLf & vbCrLf
            Next
            Return sTrace
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function
    '******************************************************************************
    '* Method:      mfrmIDE_Compile
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Forces compilation of one VBA script
    '*
    '* Parameters: nCompileType As enuVBACompileProject
    '*             sProject As String ("" if not using enuCustomProject)
    '*             bForce A value of True forces recompile
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Nothing
    '*
    '*
    '******************************************************************************
    Private Sub mfrmIDE_Compile(ByVal sender As Object, ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal bForce As Boolean) Handles mfrmIDE.Compile
        Dim sNativeStackTrace As String = String.Empty
        Dim ErrorLog As String

        Try
            ' Errors are shown in the build tab. The returned log is not used.
            Compile(nCompileType, sProject, False, False, False, bForce, Nothing, ErrorLog)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, True)
        End Try
    End Sub

    '******************************************************************************
    '* Method:      mfrmIDE_Delete
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Deletes the related files when one VBA script is deleted
    '*
    '* Parameters: ByVal sFileFullPath As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Nothing
    '*
    '*
    '******************************************************************************
    Private Sub mfrmIDE_Delete(ByVal sFileFullPath As String) Handles mfrmIDE.Delete
        Dim sNativeStackTrace As String = String.Empty
        Dim nScriptType As enumVBAScriptType
        Dim sProgID As String
        Dim nPriority As enumNotifyPriority
        Dim oNotification As IOTVBAScriptNotify
        Dim sParsedFilePath As String

        Try
            ' The type and ProgID are read before the file is deleted, because DetermineScriptType
            ' may need to read the script text to find its directive.
            nScriptType = CIDE.DetermineScriptType(sFileFullPath)
            sProgID = CIDE.GetVBAProgID(sFileFullPath)
            '******************************************************************************
            '*  Delete the script
            '******************************************************************************
            If IO.File.Exists(sFileFullPath) Then IO.File.Delete(sFileFullPath)
            'The parsed file has to be deleted too
            sParsedFilePath = AppPath() & VBA_DIRECTORY & VBA_TEMPDIRECTORY & "\" & System.IO.Path.GetFileNameWithoutExtension(sFileFullPath) & VBA_EXTENSION
            ' The parsed copy lives in the Temp directory under the script's base name with a .txt
            ' extension.
            If IO.File.Exists(sParsedFilePath) Then IO.File.Delete(sParsedFilePath)
            '******************************************************************************
            '*  Notify as deleted
            '******************************************************************************
            For nPriority = enumNotifyPriority.Last To enumNotifyPriority.First Step CType(-1, enumNotifyPriority)
                For Each oNotification In mcolNotify.Values
                    If oNotification.VBAScriptNotifyPriority = nPriority Then
                        oNotification.VBAScriptDeleted(nScriptType, sProgID)
                    End If
                Next
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, True)
        End Try
    End Sub

    '******************************************************************************
    '* Method:      UpdateEditorCollection
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Update the Editor collection
    '*
    '* Parameters:  sDllPath As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:  Nothing
    '*
    '*
    '******************************************************************************
    Public Sub UpdateEditorCollection(ByVal sDllPath As String)
        Dim sNativeStackTrace As String = String.Empty

        Try
            mfrmIDE.GetEditor.AddSDKWrapperIntoCollection(sDllPath)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Sub

    '******************************************************************************
    '* Method:      AddVBAScriptNotification
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Add VBAScriptNotification of the passed object
    '*
    '* Parameters: byval oNotify As IOTVBAScriptNotify
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:  Nothing
    '*
    '*
    '******************************************************************************
    Public Sub AddVBAScriptNotification(ByVal oNotify As IOTVBAScriptNotify)
        Dim sNativeStackTrace As String = String.Empty
        Try
            If oNotify Is Nothing Then Exit Sub

            ' IDs start at 1 and only grow during the session. 0 marks an object that is not
            ' registered.
            mnNotifyUniqueID = mnNotifyUniqueID + 1
            oNotify.VBAScriptNotifyUniqueID = mnNotifyUniqueID
            mcolNotify.Add(oNotify.VBAScriptNotifyUniqueID, oNotify)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Sub

    '******************************************************************************
    '* Method:      RemoveVBAScriptNotification
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Remove VBAScriptNotification of the passed object
    '*
    '* Parameters: byval oNotify As IOTVBAScriptNotify
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:  Nothing
    '*
    '*
    '******************************************************************************
    Public Sub RemoveVBAScriptNotification(ByVal oNotify As IOTVBAScriptNotify)
        Dim sNativeStackTrace As String = String.Empty
        Try
            ' Only the collection is checked for Nothing; oNotify itself must not be Nothing.
            If mcolNotify Is Nothing Then Exit Sub

            If mcolNotify.ContainsKey(oNotify.VBAScriptNotifyUniqueID) Then
                mcolNotify.Remove(oNotify.VBAScriptNotifyUniqueID)
                ' Resetting the ID to 0 marks the object as unregistered.
                oNotify.VBAScriptNotifyUniqueID = 0
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the script editor and brings it to the front, restoring it if it was minimized.
    ''' </summary>
    Public Sub ShowIDE(ByVal bAuthorizedPro As Boolean)
        Dim sNativeStackTrace As String = String.Empty

        Try
            '  If the form is already visible, don't initialize it again
            If Not mfrmIDE.Visible Then
                mfrmIDE.Initialize(bAuthorizedPro)
                'Now the whole file directory is shown
                mfrmIDE.SetFiles(GetScriptFiles(enumVBAScriptType.enuAllScriptTypes), bAuthorizedPro)
            End If
            mfrmIDE.Show()
            If mfrmIDE.WindowState = System.Windows.Forms.FormWindowState.Minimized Then mfrmIDE.WindowState = System.Windows.Forms.FormWindowState.Normal
            mfrmIDE.Focus()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Sub

    Public Sub HideIDE()
        Dim sNativeStackTrace As String = String.Empty

        Try
            mfrmIDE.Hide()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Registers an object whose delegates UpdateDelegates rebinds after each build. Its Key must
    ''' be unique.
    ''' </summary>
    Friend Sub AddCompileNotification(ByVal oNotify As ICompileNotification)
        ' Hashtable.Add throws ArgumentException when an object with the same Key is already
        ' registered.
        mcolCompileNotification.Add(oNotify.Key(), oNotify)
    End Sub

    Friend Sub RemoveCompileNotification(ByVal oNotify As ICompileNotification)
        ' Hashtable.Remove does nothing for an unknown Key.
        mcolCompileNotification.Remove(oNotify.Key())
    End Sub

    ''' <summary>
    ''' Returns a delegate bound to the first compiled script method whose module, name and
    ''' signature match, or Nothing.
    ''' </summary>
    Friend Function GetDelegate(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByVal atParamType() As Type, ByVal tReturnType As Type) As [Delegate]
        Dim oDelegate As [Delegate]
        '  Loop thru all compilers and find the first compiled one that has the requested method
        '  We don't actually need to loop through ALL assemblies!  Figure out which DLLs to search first.
        For Each oCompiler As CVBCompiler In mcolVBCompilers.Values
            ' Compilers are visited in key order, and the first compiled assembly with a matching
            ' method wins, so a method of the same name in a later assembly is never returned.
            ' Compilers that are not compiled are skipped.
            If oCompiler.Compiled Then
                oDelegate = oCompiler.GetDelegateFromAssembly(sModuleName, sMethodName, typeDelegate, atParamType, tReturnType)
                If Not oDelegate Is Nothing Then
                    Return oDelegate
                End If
            End If
        Next oCompiler
        '  No method with matching name and signature was found
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a runtime error report from the script frames of oEx and shows it on the editor's
    ''' Runtime tab. sName is the parsed file name that keys the line map.
    ''' </summary>
    Friend Sub AddRuntimeError(ByVal sSymbol As String, ByVal sName As String, ByVal oEx As System.Exception)
        Dim sMessage As String = ""
        Dim sInfo As String
        Dim nFrame As Integer
        Dim nLine As Integer
        Dim bValidFrame As Boolean = True
        Dim oTrace As System.Diagnostics.StackTrace = New System.Diagnostics.StackTrace(oEx, True)
        Dim oFrame As System.Diagnostics.StackFrame
        Dim colLineNumbers As SortedList(Of Integer, Integer)

        If moHashNameLineTable.ContainsKey(sName) Then
            colLineNumbers = moHashNameLineTable(sName)
        Else
            colLineNumbers = New SortedList(Of Integer, Integer)
        End If
        While bValidFrame And nFrame < oTrace.FrameCount
            oFrame = oTrace.GetFrame(nFrame)
            ' Frames are read from the innermost outward. The walk stops at the first frame whose
            ' type belongs to this component's namespace, so only frames from script code are
            ' reported. Once bValidFrame is False it stays False.
            bValidFrame = bValidFrame And (oFrame.GetMethod.ReflectedType.FullName.IndexOf(Me.GetType.Namespace) < 0)
            If bValidFrame Then
                ' Each reported frame becomes one line of the form "FileName: x; Line: n;  Symbol
                ' :s;  message", matching the layout of parse errors.
                sMessage = sMessage & "FileName: " & sName & "; "
                nLine = oFrame.GetFileLineNumber
                ' A line found in the parser's map is replaced by its mapped value. Unmapped
                ' lines, and every line of a file that has no map, are shown unchanged.
                If colLineNumbers.ContainsKey(nLine) Then
                    nLine = colLineNumbers(nLine)
                End If

                sMessage = sMessage & "Line: " & nLine & "; "
                sMessage = sMessage & " Symbol :" & sSymbol & ";  "
                sMessage = sMessage & oEx.Message & vbCrLf
            End If
            nFrame = nFrame + 1
        End While
        ' The message is shown on the thread that owns gfrmThreadSynch. BeginInvoke returns
        ' without waiting, so the caller's thread is not blocked by the editor.
        If gfrmThreadSynch.InvokeRequired Then
            gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubString(AddressOf DisplayRuntimeError), sMessage)
        Else
            DisplayRuntimeError(sMessage)
        End If
    End Sub
    ''' <summary>
    ''' Switches the editor to the Runtime tab and appends the message there. It must run on the UI
    ''' thread.
    ''' </summary>
    Private Sub DisplayRuntimeError(ByVal sStackTrace As String)
        mfrmIDE.SwitchToTab(frmIDE.enuSwitchToTab.enuRuntime)
        mfrmIDE.ShowRuntimeMessage(sStackTrace, True)
    End Sub

    '******************************************************************************
    '* Method:      CompileAll
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: call function Compile to compile all the vba files
    '*
    '* Parameters: ByVal bDebug As Boolean
    '*             ByVal bForce As Boolean
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:  Boolean SUCCESS/FAILURE
    '*
    '*
    '******************************************************************************
    Public Function CompileAll(ByVal bDebug As Boolean, ByVal bForce As Boolean) As Boolean
        Dim sNativeStackTrace As String = String.Empty
        Dim sNoUse As String
        Dim bRET As Boolean = False

        ' enuAllTemplates wipes the temp directory and the stats first, so this rebuilds
        ' everything even when bForce is False.
        Try
            'This is not a SDK function and is called only from the IDE
            bRET = Compile(enuVBACompileProject.enuAllTemplates, "", bDebug, False, False, bForce, Nothing, sNoUse)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
        Return bRET
    End Function

    '******************************************************************************
    '* Method:      Compile
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Compile a project of scripts
    '*
    '* Parameters: Public Function Compile(ByVal nCompileType As enuVBACompileProject, _
    '*                                   ByVal sProject As String, _
    '*                                    ByVal bDebug As Boolean, _
    '*                                    ByVal bStrict As Boolean, _
    '*                                    ByVal bAllowPartialCompile As Boolean, _
    '*                                    ByVal bForce As Boolean, _
    '*                                    ByVal dKnownModified As Date, _
    '*                                    ByRef sErrorLog As String) As Boolean
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:  Boolean SUCCESS/FAILURE
    '*
    '*
    '******************************************************************************

    Public Function Compile(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, _
                            ByVal bDebug As Boolean, ByVal bStrict As Boolean, _
                            ByVal bAllowPartialCompile As Boolean, ByVal bForce As Boolean, _
                            ByVal dKnownModified As Date, ByRef sErrorLog As String) As Boolean

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim bRetval As Boolean
            Dim nTicksStart As Long = Now.Ticks

            sErrorLog = ""
            VCheck.modGlobals.goMouse.Busy()

            ' A full build first clears the temp directory and the stats file. The compiler list
            ' is passed so that DLLs still loaded by a compiler are kept. With the stats file
            ' gone, IsOutdatedDLL finds no stored version, so every project rebuilds even when
            ' bForce is False.
            If nCompileType = enuVBACompileProject.enuAllTemplates AndAlso IO.Directory.Exists(AppPath() & VBA_DIRECTORY & "\Temp") Then
                DeleteAllVBAFiles(AppPath() & VBA_DIRECTORY & "\Temp", "*", True, mcolVBCompilers)
            End If

            mfrmIDE.SwitchToTab(frmIDE.enuSwitchToTab.enuBuild)
            ' Strategy builds keep the earlier build, runtime and debug messages, so the output of
            ' several strategy builds collects in the build tab.
            If nCompileType <> enuVBACompileProject.enuStrategyTemplate Then
                mfrmIDE.ShowBuildMessage("", False)
                mfrmIDE.ShowRuntimeMessage("", False)
                mfrmIDE.ShowDebugMessage("", False)
            End If

            '******************************************************************************
            '*  The script directory must exists, since it contains default scripts that
            '*  are shipped with the application.
            '******************************************************************************

            If Not IO.Directory.Exists(AppPath() & VBA_DIRECTORY) Then
                Throw New System.IO.DirectoryNotFoundException(TL("Directory '%1' does not exist!", AppPath() & VBA_DIRECTORY))
            End If


            '******************************************************************************
            '*  Compile VBA scripts into Assemblies
            '******************************************************************************
            bRetval = CompileDLLs(nCompileType, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog)

            ' Color charts, setups, lists and option targets do not rebind delegates after a
            ' build.
            Select Case nCompileType
                Case enuVBACompileProject.enuColorChartsTempl, enuVBACompileProject.SetupsTemplates
                    'Do nothing
                Case enuVBACompileProject.enuListTemplate, enuVBACompileProject.enuOptionsTargets
                    'Do nothing
                Case Else
                    UpdateDelegates(nCompileType)
            End Select
            ' Listeners receive VBAScriptChanged only for these compile kinds. Single template
            ' builds do not notify.
            If nCompileType = enuVBACompileProject.enuAllTemplates OrElse nCompileType = enuVBACompileProject.enuCustomProjects _
                OrElse nCompileType = enuVBACompileProject.enuTemplates OrElse nCompileType = enuVBACompileProject.enuGlobalAndOmniPilot _
                OrElse nCompileType = enuVBACompileProject.enuCustomProject Then
                NotifyAllChanges()
            End If


            VCheck.modGlobals.goMouse.Done()
            goProcess.ProcessMajor = ""

            TraceTiming(nTicksStart, "Total build time: ")

            Compile = bRetval

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try


    End Function

    '******************************************************************************
    '* Method:      GlobalCompiled
    '* ClassName:   CIDE
    '* Date:        4/30/2008
    '*
    '* Description: Return Global Compiled Flag
    '*
    '* Parameters: None
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:  Boolean
    '*
    '*
    '******************************************************************************

    Public Function GlobalCompiled() As Boolean
        Dim sNativeStackTrace As String = String.Empty
        Dim oGlobalCompiler As CVBCompiler

        Try
            Dim sNameSpace As String
            ' This key must match the one CompileDLL registers the Global compiler under. If the
            ' two are built differently, the lookup misses and Global counts as not compiled.
            sNameSpace = ScriptNameFix(AppName() & "_" & PREFIX & AppName() & "_" & msGLOBAL)

            If mcolVBCompilers.ContainsKey(sNameSpace) Then
                oGlobalCompiler = mcolVBCompilers(sNameSpace)
                Return oGlobalCompiler.Compiled()
            Else
                Return False
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns the Global compiler's error text, or "" when no Global compiler is registered.
    ''' </summary>
    Public Function GlobalErrorString() As String
        Dim sNativeStackTrace As String = String.Empty
        Dim oGlobalCompiler As CVBCompiler

        Try
            Dim sNameSpace As String
            sNameSpace = ScriptNameFix(AppName() & "_" & PREFIX & AppName() & "_" & msGLOBAL)

            If mcolVBCompilers.ContainsKey(sNameSpace) Then
                oGlobalCompiler = mcolVBCompilers(sNameSpace)
                Return oGlobalCompiler.CompileErrorString()
            Else
                Return ""
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      CompileDLLs
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Do Compile work for: 1) One single Project
    '*                                   2) The global and omnipilot
    '*                                   3) All templates
    '*
    '* Parameters: ByVal nCompileType As enuVBACompileProject
    '*             ByVal sProject As String
    '*             ByVal bDebug As Boolean
    '*             ByVal bStrict As Boolean
    '*             ByVal bAllowPartialCompile As Boolean
    '*             ByVal dKnownModified As Date
    '*             ByVal bForce As Boolean
    '*             ByRef sErrorLog As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:  Boolean SUCCESS/FAILURE
    '*
    '*
    '******************************************************************************
    Private Function CompileDLLs(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, _
                                ByVal bDebug As Boolean, ByVal bStrict As Boolean, _
                                ByVal bAllowPartialCompile As Boolean, ByVal dKnownModified As System.DateTime, _
                                ByVal bForce As Boolean, _
                                ByRef sErrorLog As String) As Boolean

        Dim asDirectories() As String
        Dim bCompileSucceeds As Boolean = True
        Dim i As Integer

        '******************************************************************************
        '*  If compile all, do it
        '******************************************************************************
        Select Case nCompileType

            Case enuVBACompileProject.enuGlobalAndOmniPilot
                ' Only the global group is built with bDislayNoFilesMessage set to True, so an
                ' empty global set is reported in the build tab.
                bCompileSucceeds = CompileDLL(msGLOBAL, msGLOBAL, GetScriptFilesForProject(nCompileType, sProject), nCompileType, False, False, bDebug, bStrict, bAllowPartialCompile, True, dKnownModified, bForce, sErrorLog)

            Case enuVBACompileProject.enuOmniPilotOnly
                bCompileSucceeds = CompileDLL("OmniPilot", "OmniPilot", GetScriptFilesForProject(nCompileType, sProject), nCompileType, False, False, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)

            Case enuVBACompileProject.enuCustomProject
                bCompileSucceeds = CompileDLL(sProject, sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, False, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)

            Case enuVBACompileProject.enuStrategyTemplate
                bCompileSucceeds = CompileDLL("Strategies" & sProject, "Strategies - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)

            Case enuVBACompileProject.enuListTemplate
                ' List folder names are encoded identifiers. The display name is decoded with
                ' RestoreFromUniqueVBAIdentifier.
                bCompileSucceeds = CompileDLL(sProject, RestoreFromUniqueVBAIdentifier(sProject), GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)

            Case enuVBACompileProject.enuColorChartsTempl
                bCompileSucceeds = CompileDLL("ColorCharts" & sProject, "ColorCharts - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)

            Case enuVBACompileProject.TradePlansTemplates
                bCompileSucceeds = CompileDLL("TradePlans" & sProject, "TradePlans - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)

            Case enuVBACompileProject.SetupsTemplates
                bCompileSucceeds = CompileDLL("Setups" & sProject, "Setups - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)


            Case enuVBACompileProject.enuOptionsTargets
                bCompileSucceeds = CompileDLL(sProject, sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)

            Case enuVBACompileProject.TradeScopesTemplates
                bCompileSucceeds = CompileDLL("TradeScopes" & sProject, "TradeScopes - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)

            Case enuVBACompileProject.enuCustomProjects   '  Compile all custom projects
                asDirectories = IO.Directory.GetDirectories(AppPath() & VBA_DIRECTORY)
                For i = 0 To asDirectories.Length - 1
                    If Not IsReservedDirectory(asDirectories(i)) Then
                        ' The folder name becomes the project name. GetFileNameWithoutExtension
                        ' drops anything after the last dot.
                        sProject = System.IO.Path.GetFileNameWithoutExtension(asDirectories(i))
                        ' bCompileSucceeds is the left operand of a non-short-circuit And, so the
                        ' remaining projects still compile after one fails. The flag only records
                        ' that at least one failed.
                        bCompileSucceeds = bCompileSucceeds And CompileDLL(sProject, sProject, GetScriptFilesForProject(enuVBACompileProject.enuCustomProject, sProject), enuVBACompileProject.enuCustomProject, True, False, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)
                    End If
                Next i

            Case enuVBACompileProject.enuStrategyTemplates
                ' A missing Strategies folder compiles nothing and still counts as success.
                If System.IO.Directory.Exists(AppPath() & VBA_DIRECTORY & VBA_STRATEGIES) Then
                    asDirectories = IO.Directory.GetDirectories(AppPath() & VBA_DIRECTORY & VBA_STRATEGIES)
                    For i = 0 To asDirectories.Length - 1
                        sProject = System.IO.Path.GetFileNameWithoutExtension(asDirectories(i))
                        bCompileSucceeds = bCompileSucceeds And CompileDLL("Strategies" & sProject, "Strategies - " & sProject, GetScriptFilesForProject(enuVBACompileProject.enuStrategyTemplate, sProject), enuVBACompileProject.enuStrategyTemplate, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)
                    Next i
                End If

            Case enuVBACompileProject.enuListTemplates
                If System.IO.Directory.Exists(AppPath() & VBA_DIRECTORY & VBA_LISTS) Then
                    asDirectories = System.IO.Directory.GetDirectories(AppPath() & VBA_DIRECTORY & VBA_LISTS)
                    For i = 0 To asDirectories.Length - 1
                        sProject = System.IO.Path.GetFileNameWithoutExtension(asDirectories(i))
                        bCompileSucceeds = bCompileSucceeds And CompileDLL(sProject, RestoreFromUniqueVBAIdentifier(sProject), GetScriptFilesForProject(enuVBACompileProject.enuListTemplate, sProject), enuVBACompileProject.enuListTemplate, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, bForce, sErrorLog)
                    Next i
                End If

            Case enuVBACompileProject.enuColorChartsTemplates
                If System.IO.Directory.Exists(AppPath() & VBA_DIRECTORY & VBA_COLORCHARTS) Then
                    asDirectories = System.IO.Directory.GetDirectories(AppPath() & VBA_DIRECTORY & VBA_COLORCHARTS)
                    For i = 0 To asDirectories.Length - 1
                        sProject = System.IO.Path.GetFileNameWithoutExtension(asDirectories(i))
                        ' Color charts, trade plans and setups recurse once per project folder, so
                        ' each project goes through the single-project case with its prefixed
                        ' name.
                        bCompileSucceeds = bCompileSucceeds And CompileDLLs(enuVBACompileProject.enuColorChartsTempl, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog)
                    Next i
                End If

            Case enuVBACompileProject.enuTradePlansTemplates
                If System.IO.Directory.Exists(AppPath() & VBA_DIRECTORY & VBA_TRADEPLANS) Then
                    asDirectories = System.IO.Directory.GetDirectories(AppPath() & VBA_DIRECTORY & VBA_TRADEPLANS)
                    For i = 0 To asDirectories.Length - 1
                        sProject = System.IO.Path.GetFileNameWithoutExtension(asDirectories(i))
                        bCompileSucceeds = bCompileSucceeds And CompileDLLs(enuVBACompileProject.TradePlansTemplates, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog)
                    Next i
                End If

            Case enuVBACompileProject.enuSetupsTemplates
                If System.IO.Directory.Exists(AppPath() & VBA_DIRECTORY & VBA_SETUPS) Then
                    asDirectories = System.IO.Directory.GetDirectories(AppPath() & VBA_DIRECTORY & VBA_SETUPS)
                    For i = 0 To asDirectories.Length - 1
                        sProject = System.IO.Path.GetFileNameWithoutExtension(asDirectories(i))
                        bCompileSucceeds = bCompileSucceeds And CompileDLLs(enuVBACompileProject.SetupsTemplates, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog)
                    Next i
                End If

            Case enuVBACompileProject.enuAllTemplates  ' Compile everything
                ' And does not short-circuit, so every group is compiled even after an earlier one
                ' fails, and the result is False if any group failed. The global group must come
                ' first: CompileDLL looks up the Global compiler by key when linking a project,
                ' and that lookup throws if Global was never registered. Custom projects come next
                ' because the template groups link every custom project that is already compiled.
                bCompileSucceeds = _
                        CompileDLLs(enuVBACompileProject.enuGlobalAndOmniPilot, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuCustomProjects, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuStrategyTemplates, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuColorChartsTemplates, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuTradePlansTemplates, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuSetupsTemplates, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuListTemplates, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog)


            Case enuVBACompileProject.enuTemplates   '  Compile all templates
                ' The same order rule applies. The global group is built before the custom
                ' projects, which link to the Global assembly. Both calls always run because And
                ' does not short-circuit.
                bCompileSucceeds = _
                        CompileDLLs(enuVBACompileProject.enuGlobalAndOmniPilot, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuCustomProjects, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, bForce, sErrorLog)

            Case enuVBACompileProject.enuNone   '  Compile nothing - just initialize the IDE
                Exit Function

            Case Else
                ' Returns False for enuNone and for unknown kinds.
                Exit Function

        End Select

        Return bCompileSucceeds

    End Function


    '******************************************************************************
    '* Method:      CompileDLL
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Performs actual compilation of a DLL
    '*
    '* Parameters: ByVal sProjectName As String
    '*             ByVal sProjectDisplayName As String
    '*             ByVal asPaths() As String
    '*             ByVal nCompileType As enuVBACompileProject
    '*             ByVal bLinkToGlobal As Boolean
    '*             ByVal bLinkToCustomProjects As Boolean
    '*             ByVal bDebug As Boolean
    '*             ByVal bStrict As Boolean
    '*             ByVal bAllowPartialCompile As Boolean
    '*             ByVal bDislayNoFilesMessage As Boolean
    '*             ByVal dKnownModified As Date
    '*             ByVal bForce As Boolean
    '*             ByRef sErrorLog As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:  Boolean SUCCESS/FAILURE
    '*
    '*
    '******************************************************************************
    Private Function CompileDLL( _
                            ByVal sProjectName As String, _
                            ByVal sProjectDisplayName As String, _
                            ByVal asPaths() As String, _
                            ByVal nCompileType As enuVBACompileProject, _
                            ByVal bLinkToGlobal As Boolean, _
                            ByVal bLinkToCustomProjects As Boolean, _
                            ByVal bDebug As Boolean, _
                            ByVal bStrict As Boolean, _
                            ByVal bAllowPartialCompile As Boolean, _
                            ByVal bDislayNoFilesMessage As Boolean, _
                            ByVal dKnownModified As Date, _
                            ByVal bForce As Boolean, _
                            ByRef sErrorLog As String) As Boolean


        '******************************************************************************
        '*  Declarations
        '******************************************************************************

        Dim asLocalPaths() As String
        Dim asParsedPaths() As String
        Dim bParseFailure As Boolean
        Dim bCompileFailure As Boolean
        Dim nScriptCount As Integer
        Dim nNewModified As Long
        Dim nNewHash As Integer
        Dim sDLLVersion As String
        Dim oGlobalCompiler As CVBCompiler
        Dim oCompiler As CVBCompiler
        Dim sCompileOutput As String
        Dim sErrorMessage As String
        Dim sGlobalName As String
        Dim sNameSpace As String
        Dim sSavedDll As String

        '  VelmeVik rather than mscordll.dll which include more built in types like int, bool, double, also include general .Net methods
        Dim sLinkedAssemblyNames As String = "Microsoft.VisualBasic.dll,System.dll,System.Data.dll,System.Drawing.dll,System.Windows.Forms.dll,System.XML.dll,VTBase80.dll,VTLanguage80.dll"

        ' These comma-separated lists are handed to the compiler. The Global, SDK wrapper and
        ' custom project DLLs are appended below, and each is added only when it is already
        ' compiled.
        Dim sNewNamespaces As String = "Microsoft.VisualBasic,System,System.Collections,System.Data,System.Diagnostics,System.Drawing,System.Windows.Forms,System.Drawing.Color,VTBase80,VTLanguage80,VTLanguage80.Signal"

        '******************************************************************************
        '*  Get start time
        '******************************************************************************
        Dim dCompileStart As Date = Now
        Dim nCompileTickStart As Long = dCompileStart.Ticks
        '******************************************************************************
        '*  Get temp file names
        '******************************************************************************
        Dim sParseDirectory As String = AppPath() & VBA_DIRECTORY & VBA_TEMPDIRECTORY
        ' Every call gives a new numbered DLL path, so a DLL already loaded by a compiler is never
        ' written over. sNameSpace receives the project root with its spaces removed, and that
        ' root becomes the compiler key. For example, with AppName() returning "App", project "My
        ' Proj" and counter 3, the path ends in "tmpVBAApp_MyProj3.dll".
        Dim sAssemblyPath As String = VBATempFileName(sParseDirectory, PREFIX & AppName() & "_" & sProjectName, ".dll", sNameSpace)


        '  Create a compiler object
        If mcolVBCompilers.ContainsKey(CVBCompiler.SafeNameSpaceName(AppName() & "_" & sNameSpace)) Then
            oCompiler = mcolVBCompilers(CVBCompiler.SafeNameSpaceName(AppName() & "_" & sNameSpace))
        Else
            oCompiler = New CVBCompiler(AppName() & "_" & sNameSpace, nCompileType)
        End If
        ' The compiler is registered before the no-files check and before compiling.
        ' GlobalCompiled, GetDelegate and the link step can then find it even when the project has
        ' nothing to build or its build fails. The indexer replaces any existing entry, so a
        ' second registration under the same key does nothing harmful.
        mcolVBCompilers(oCompiler.NameSpaceName) = oCompiler

        '******************************************************************************
        '*  Return if there are no files to compile
        '******************************************************************************

        If asPaths.Length <= 0 Then
            ' An empty project counts as success and leaves the compiler's previous assembly as it
            ' was.
            If bDislayNoFilesMessage Then mfrmIDE.ShowBuildMessage(TL("Build (%1): No script files to compile", sProjectDisplayName) & vbCrLf, True)
            Return True
        End If
        If Not IO.Directory.Exists(AppPath() & VBA_DIRECTORY & VBA_TEMPDIRECTORY) Then
            IO.Directory.CreateDirectory(AppPath() & VBA_DIRECTORY & VBA_TEMPDIRECTORY)
        End If

        '******************************************************************************
        '*  Return now (and use known old DLL name) if the modified and hash codes
        '    haven't changed, or if the dll itself hasn't changed.  Note that we can't simply
        '    compare pre-calced values, since we don't know when the last compile occurred;
        '    we need to do some work to see if we even need to recompile
        '******************************************************************************

        If Not bForce And Not IsOutdatedDLL(sProjectName, bLinkToGlobal, True, asPaths, dKnownModified.Ticks, sSavedDll, nNewModified, nNewHash, sDLLVersion) Then
            ' If the cached DLL cannot be loaded, execution falls through and the project is
            ' rebuilt as if it were outdated.
            If oCompiler.LoadAssembly(sSavedDll) Then
                ' Older numbered builds of a project are cleared only once per session, and only
                ' after a cached DLL was loaded. Later cache hits skip the directory scan.
                If Not mcolProjectsCleanup.Contains(sProjectName) Then
                    '  Remove all versions in the temp directory except the one we loaded
                    DeleteFilesExcept(sParseDirectory, VBATempFileNameRoot(PREFIX & AppName() & "_" & sProjectName), sSavedDll)
                    mcolProjectsCleanup.Add(sProjectName)
                End If
                Return True
            End If
        End If

        '******************************************************************************
        '*  Show we are doing something
        '******************************************************************************
        goProcess.ProcessMajor = TL("Parsing: %1", sProjectDisplayName)

        '******************************************************************************
        '*  Parse scripts
        '******************************************************************************
        ParseDLL(bLinkToCustomProjects, asPaths, asParsedPaths, nScriptCount, sErrorLog, bParseFailure)

        '******************************************************************************
        '*  Compile parsed scripts
        '******************************************************************************
        If (Not bParseFailure) Or (bAllowPartialCompile AndAlso nScriptCount > 0) Then
            goProcess.ProcessMajor = TL("Compiling: %1", sProjectDisplayName)

            '******************************************************************************
            '*  Get local directory names
            '******************************************************************************
            'Microsoft.VisualBasic.dll is needed for trace, and Strategies.dll because VTStrat80.dll is not found
            ReDim asLocalPaths(1)
            ' These folders are where the compiler looks for the referenced DLLs. The SDK
            ' wrapper's folder is added when that wrapper is compiled.
            asLocalPaths(0) = AppPath() & "\Dlls"
            asLocalPaths(1) = AppPath() & VBA_DIRECTORY & VBA_TEMPDIRECTORY

            '******************************************************************************
            '*  For non global compiles, add the global script code
            '******************************************************************************
            If bLinkToGlobal Then

                sGlobalName = ScriptNameFix(AppName() & "_" & PREFIX & AppName() & "_" & msGLOBAL)
                ' The indexer throws KeyNotFoundException when no Global compiler is registered,
                ' so a linked project can only be built after a global compile has run in this
                ' session. The Global compiler is registered even when it had no scripts to
                ' compile, so the lookup succeeds in that case and the Compiled check below
                ' decides whether anything is linked.
                oGlobalCompiler = mcolVBCompilers(sGlobalName)
                If oGlobalCompiler.Compiled() Then
                    sLinkedAssemblyNames = sLinkedAssemblyNames & "," & IO.Path.GetFileName(oGlobalCompiler.DLLPath) & ""
                    sNewNamespaces = sNewNamespaces & "," & oGlobalCompiler.NameSpaceName
                End If

            End If

            If modSDKWrapper.SDKCompiled Then
                ' ReDim Preserve with the old Length as the new upper bound grows the array by
                ' exactly one slot, for example from 2 to 3 entries.
                ReDim Preserve asLocalPaths(asLocalPaths.Length)
                asLocalPaths(asLocalPaths.Length - 1) = System.IO.Path.GetDirectoryName(modSDKWrapper.OutPutDllPath)
                sLinkedAssemblyNames = sLinkedAssemblyNames & "," & IO.Path.GetFileName(modSDKWrapper.OutPutDllPath) & ""
                sNewNamespaces = sNewNamespaces & ",SDKWrapper"
            End If

            '******************************************************************************
            '*  Add custom projects to compile
            '******************************************************************************
            If bLinkToCustomProjects Then

                ' Every compiled custom project is linked, in key order. When a custom project is
                ' recompiled, projects linked to it are not rebuilt here; their stats do not track
                ' custom projects.
                For Each oCompileCustom As CVBCompiler In mcolVBCompilers.Values
                    If oCompileCustom.Compiled Then
                        If oCompileCustom.CompileType = enuVBACompileProject.enuCustomProject Then
                            sLinkedAssemblyNames = sLinkedAssemblyNames & "," & IO.Path.GetFileName(oCompileCustom.DLLPath) & ""
                            sNewNamespaces = sNewNamespaces & "," & oCompileCustom.NameSpaceName
                        End If
                    End If
                Next oCompileCustom

            End If

            '******************************************************************************
            '*  Compile scripts into assemblies
            '******************************************************************************
            If oCompiler.Compile(True, asParsedPaths, bDebug, bStrict, sLinkedAssemblyNames, sNewNamespaces, asLocalPaths, sAssemblyPath, sCompileOutput, sErrorMessage, moHashNameLineTable) Then
                ' The stats are written only on success, so a failed build leaves the previous
                ' record and DLL in place for the next cache check.
                SetCompiledStats(sProjectName, sAssemblyPath, Now, nNewModified, nNewHash, sDLLVersion)
                TraceTiming(nCompileTickStart, TL("Build (%1): succeeded", sProjectDisplayName))

                mfrmIDE.ShowBuildMessage(TL("Build (%1): succeeded.", sProjectDisplayName) & vbCrLf, True)
                sErrorLog = sErrorLog & sErrorMessage
                goProcess.ProcessMajor = ""
                Return True
            Else
                mfrmIDE.ShowBuildMessage(sErrorMessage, True)
                sErrorLog = sErrorLog & sErrorMessage
            End If

        Else
            '******************************************************************************
            '*  Script parsing failed.  We can't parse the scripts because of parse errors,
            '*  so we don't delete those to prevent this from happenning again.
            '******************************************************************************
            mfrmIDE.ShowBuildMessage(sErrorMessage, True)
            sErrorLog = sErrorLog & sErrorMessage
        End If

        '******************************************************************************
        '*  Return something
        '******************************************************************************
        goProcess.ProcessMajor = ""
        ' This point is reached only when parsing or compiling failed. bCompileFailure is never
        ' assigned, so this returns False.
        Return bCompileFailure

    End Function

    '******************************************************************************
    '* Method:      IsOutdatedDLL
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Detect if an Assembly is outdated.  To be at all valid, the modified date of
    '*              the last DLL created must be at least equal to the maximum modify date.  If not
    '*              equal then the hash codes must be checked.  To get the maximums, look first
    '*              at the global maximum and then at the custom DLL maximum.  Return those
    '*              values so that they can be recorded if the assembly is successfully built.  Also
    '*              check to make sure that the current IDE version matches the previously
    '*              compiled DLL.  If the version isn't the same, then force compilation just in case
    '*              scripts aren't backwards compatible
    '*
    '* Parameters: ByVal sProjectName As String
    '*             ByVal bLinkToGlobal As Boolean
    '*             ByVal bLinkToSDK As Boolean
    '*             ByVal asPaths() As String
    '*             ByVal lKnownModified As Long
    '*             ByRef sSavedDll As String
    '*             ByRef lNewModified As Long
    '*             ByRef nNewHash As Integer
    '*             ByRef sNewVersion As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:  Boolean
    '*
    '*
    '******************************************************************************
    Friend Shared Function IsOutdatedDLL(ByVal sProjectName As String, _
                                    ByVal bLinkToGlobal As Boolean, _
                                    ByVal bLinkToSDK As Boolean, _
                                    ByVal asPaths() As String, _
                                    ByVal lKnownModified As Long, _
                                    ByRef sSavedDll As String, _
                                    ByRef lNewModified As Long, _
                                    ByRef nNewHash As Integer, _
                                    ByRef sNewVersion As String) As Boolean


        Dim lDLLModified As Long
        Dim lDLLGlobalModified As Long
        Dim lGlobalModified As Long
        Dim lSDKModified As Long
        Dim lDLLSDKModified As Long
        Dim nDLLHash As Integer
        Dim nLastGlobalHash As Integer
        Dim nDLLGlobalHash As Integer
        Dim nDLLSDKHash As Integer
        Dim nLastSDKHash As Integer
        Dim sLastDllVersion As String

        '******************************************************************************
        '*  Assume that we're going to have to compile until proven guilty
        '******************************************************************************

        sSavedDll = ""             'We don't have a dll
        '******************************************************************************
        '*  Get latest properties from the current scripts
        '******************************************************************************

        If lKnownModified > 0 Then
            ' A caller that already knows the newest modification time skips the file scan.
            ' Callers that pass Nothing for the date give Date.MinValue, whose Ticks is 0, so the
            ' scan runs.
            lNewModified = lKnownModified
        Else
            lNewModified = GetLastModifiedDate(asPaths).Ticks
        End If
        'Copy the array to preserve the original order of the string array asPaths
        Dim asSortedPaths(asPaths.Length - 1) As String
        asPaths.CopyTo(asSortedPaths, 0)
        ' Sorting a copy makes the hash independent of the order in which the directory listing
        ' returned the files, while asPaths keeps its order for parsing. For example,
        ' {"b.txt","a.txt"} and {"a.txt","b.txt"} give the same hash.
        Array.Sort(asSortedPaths)
        nNewHash = CalculateHash(asSortedPaths)

        '******************************************************************************
        '*  Get the dll stats
        '******************************************************************************
        '  Load the file stats
        sLastDllVersion = CIni.LoadStringFromIni(msStatsFile, sProjectName, "Version", "")
        ' Compared with the version stored in this project's section. A mismatch returns True
        ' before the DLL path is read, so sSavedDll stays "" and the caller loads nothing. After a
        ' full build or a version change the stats file is gone, the stored version reads as "",
        ' and every project counts as outdated.
        sNewVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString()


        '******************************************************************************
        '*  Check version
        '******************************************************************************
        If sNewVersion <> sLastDllVersion Then Return True


        '  See if the assembly is available
        sSavedDll = CIni.LoadStringFromIni(msStatsFile, sProjectName, "Dll", "")
        ' If the recorded DLL no longer exists, the project is rebuilt. sSavedDll keeps the path
        ' that was read, but the caller does not load it because True is returned.
        If Not IO.File.Exists(sSavedDll) Then Return True

        '******************************************************************************
        '*  Return true if the dll is older than any of the script files
        '******************************************************************************

        lDLLModified = IO.File.GetLastWriteTime(sSavedDll).Ticks
        ' A DLL written before the newest script was modified is stale.
        If lDLLModified < lNewModified Then Return True

        '******************************************************************************
        '*  If custom, compare global dll date to global date, and global hash to last
        '*  global has for this dll.  Note that we don't need to compare custom hash to
        '*  saved dll hash.
        '******************************************************************************

        If bLinkToGlobal Then

            ' Missing keys read as "0". A project built before any Global stats existed therefore
            ' still matches, as long as Global has none recorded now.
            lGlobalModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, msGLOBAL, "Modified", "0"))
            lDLLGlobalModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, sProjectName, "GlobalModified", "0"))
            ' These values compare the Global stats on record now with the snapshot saved when
            ' this DLL was built. A Global rebuild writes new Modified and Hash values, which
            ' forces every project linked to Global to rebuild.
            If lGlobalModified <> lDLLGlobalModified Then Return True

            nLastGlobalHash = ParseInteger(CIni.LoadStringFromIni(msStatsFile, msGLOBAL, "Hash", "0"))
            nDLLGlobalHash = ParseInteger(CIni.LoadStringFromIni(msStatsFile, sProjectName, "GlobalHash", "0"))
            If nLastGlobalHash <> nDLLGlobalHash Then Return True

        End If
        ' CompileDLL always passes True here, so the SDK wrapper stats are compared for every
        ' project, whether or not the wrapper was linked.
        If bLinkToSDK Then

            lSDKModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Modified", "0"))
            lDLLSDKModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, sProjectName, "SDKModified", "0"))
            If lSDKModified <> lDLLSDKModified Then Return True

            nLastSDKHash = ParseInteger(CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Hash", "0"))
            nDLLSDKHash = ParseInteger(CIni.LoadStringFromIni(msStatsFile, sProjectName, "SDKHash", "0"))
            If nLastSDKHash <> nDLLSDKHash Then Return True

        End If

        '******************************************************************************
        '*  Check for modified - can't recompile an overwritten template
        '******************************************************************************

        lDLLModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, sProjectName, "Modified", "0"))
        nDLLHash = ParseInteger(CIni.LoadStringFromIni(msStatsFile, sProjectName, "Hash", "0"))
        ' Both values must match those recorded at the last successful build. A deleted or renamed
        ' script changes the hash even when no remaining file is newer than the DLL. A script
        ' restored with an older date changes the modified value.
        If lNewModified = lDLLModified And nNewHash = nDLLHash Then Return False

        '******************************************************************************
        '*  Return a status
        '******************************************************************************

        Return True

    End Function

    '******************************************************************************
    '* Method:      SetCompiledStats
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Set the compilied stats
    '*
    '* Parameters:  ByVal sProjectName As String
    '*              ByVal sDll As String
    '*              ByVal dLastCompiled As Date
    '*              ByVal lLastModified As Long
    '*              ByVal nHashcode As Integer
    '*              ByVal sVersion As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:  Nothing
    '*
    '*
    '******************************************************************************
    Friend Shared Sub SetCompiledStats(ByVal sProjectName As String, _
                                ByVal sDll As String, _
                                ByVal dLastCompiled As Date, _
                                ByVal lLastModified As Long, _
                                ByVal nHashcode As Integer, _
                               ByVal sVersion As String)

        Dim sValue As String

        '******************************************************************************
        '*  Set properties
        '******************************************************************************

        CIni.SaveStringToIni(msStatsFile, sProjectName, "Modified", lLastModified.ToString)
        ' Each project section holds four keys. Modified and Hash describe the script set, Dll
        ' holds the path of the built file, and Version holds the version of this assembly at
        ' build time.
        CIni.SaveStringToIni(msStatsFile, sProjectName, "Hash", nHashcode.ToString)
        CIni.SaveStringToIni(msStatsFile, sProjectName, "Dll", sDll)
        CIni.SaveStringToIni(msStatsFile, sProjectName, "Version", sVersion)

        '******************************************************************************
        '*  Save last modifieds and hashes that this dll is based on
        '******************************************************************************

        sValue = CIni.LoadStringFromIni(msStatsFile, msGLOBAL, "Modified", "0")
        ' This saves a snapshot of the Global and SDKWrapper stats that this DLL was built
        ' against; IsOutdatedDLL compares the snapshot with the current values to detect a rebuilt
        ' dependency. The values are copied as raw strings, so a missing key stores "0". When a
        ' project is built right after Global, the snapshot already holds Global's new values.
        CIni.SaveStringToIni(msStatsFile, sProjectName, "GlobalModified", sValue)

        sValue = CIni.LoadStringFromIni(msStatsFile, msGLOBAL, "Hash", "0")
        CIni.SaveStringToIni(msStatsFile, sProjectName, "GlobalHash", sValue)

        sValue = CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Modified", "0")
        CIni.SaveStringToIni(msStatsFile, sProjectName, "SDKModified", sValue)

        sValue = CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Hash", "0")
        CIni.SaveStringToIni(msStatsFile, sProjectName, "SDKHash", sValue)

    End Sub

    ''' <summary>
    ''' Returns true if the application version has changed since the last dll was compiled
    ''' 
    ''' </summary>
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Friend Shared Function VersionChanged() As Boolean
        Dim sCurrentVersion As String
        Dim sDllVersion As String

        sDllVersion = CIni.LoadStringFromIni(msStatsFile, "_General_", "Version", "")
        sCurrentVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString()

        ' A missing entry reads as "", so a first run without a stats file counts as a change.
        Return Not (sCurrentVersion = sDllVersion)

    End Function

    ''' <summary>
    ''' Updates the version number of the dll compiles
    ''' 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Friend Shared Sub UpdateVersion()
        ' Written under _General_, apart from the project sections, which is where VersionChanged
        ' reads it.
        CIni.SaveStringToIni(msStatsFile, "_General_", "Version", System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString())
    End Sub

    '******************************************************************************
    '* Method:      ParseDLL
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Parse a DLL
    '*
    '* Parameters: ByVal bLinkToCustom As Boolean
    '*             ByVal asPaths() As String
    '*             ByRef asParsedPaths() As String
    '*             ByRef nParsedPathCount As Integer
    '*             ByRef sErrorLog As String
    '*             ByRef bHasAnyFailure As Boolean
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Nothing
    '*
    '*
    '******************************************************************************
    Private Sub ParseDLL(ByVal bLinkToCustom As Boolean, ByVal asPaths() As String, _
                                ByRef asParsedPaths() As String, ByRef nParsedPathCount As Integer, _
                                ByRef sErrorLog As String, ByRef bHasAnyFailure As Boolean)

        Dim i As Integer
        Dim sSource As String
        Dim sFileName As String
        Dim sOutPutCode As String
        Dim bHasParseError As Boolean
        Dim sParseErrors As String
        Dim sErrorMessage As String
        Dim sParsedPath As String
        Dim sParseNotOK As String
        Dim colLineNumbers As SortedList(Of Integer, Integer)


        '******************************************************************************
        '*  Parse in temp directory
        '******************************************************************************

        ReDim asParsedPaths(asPaths.Length - 1)

        For i = 0 To asPaths.Length - 1

            sSource = CFile.Load(asPaths(i))
            sFileName = System.IO.Path.GetFileName(asPaths(i))

            ' A name that fails IsValidFileName is skipped and logged, and it is listed in one
            ' message box after the loop. Such files are neither parsed nor compiled.
            If IsValidFileName(System.IO.Path.GetFileNameWithoutExtension(asPaths(i))) Then
                ' Or accumulates, so the flag is reset after each failed file further down.
                ' Without that reset, every later file would also count as failed.
                bHasParseError = bHasParseError Or Not ParseScript(sSource, asPaths(i), sOutPutCode, bLinkToCustom, sParseErrors, _
                        colLineNumbers, AddressOf Editor.TextEditorControl.GetOtherName, AddressOf GetArgType, AddressOf GetVBAArgType, AddressOf IsNETConstant, AddressOf Editor.TextEditorControl.IsValidDotNetKeyWord, AddressOf IsOmniLanguageKeyword)

                'The original scripts are kept as they are; the parsed scripts are saved in the temp directory
                sParsedPath = AppPath() & VBA_DIRECTORY & VBA_TEMPDIRECTORY & "\" & sFileName
                '  Save parsed script
                CFile.Save(sParsedPath, sOutPutCode)
                ' The line map is stored under the parsed file name and replaces any map from an
                ' earlier parse. AddRuntimeError then maps runtime lines against the latest
                ' translation. The parsed output is saved even when parsing failed.
                If moHashNameLineTable.ContainsKey(sFileName) Then
                    moHashNameLineTable.Item(sFileName) = colLineNumbers
                Else
                    moHashNameLineTable.Add(sFileName, colLineNumbers)
                End If

                If bHasParseError Then
                    '  Warn user about parse failure
                    sErrorMessage = FormParsingErrors(sParseErrors, sFileName)

                    mfrmIDE.ShowBuildMessage(sErrorMessage, True)
                    sErrorLog = sErrorLog & sErrorMessage

                    bHasParseError = False
                    bHasAnyFailure = True
                Else
                    ' Only scripts that parsed successfully enter asParsedPaths. They are packed
                    ' from index 0, so the array can be shorter than asPaths.
                    asParsedPaths(nParsedPathCount) = sParsedPath
                    nParsedPathCount = nParsedPathCount + 1
                End If
            Else
                sParseNotOK = sParseNotOK & sFileName & "; "
                Log(asPaths(i) & " is invalid script file name, so it is not compiled")
            End If
        Next

        ' The trailing "; " is removed before display. For example, "a b.txt; c-d.txt; " becomes
        ' "a b.txt; c-d.txt".
        If sParseNotOK Is Nothing = False AndAlso sParseNotOK.Length > 2 Then
            sParseNotOK = sParseNotOK.Substring(0, sParseNotOK.Length - 2)
            MessageBox.Show(TL(String.Format("These files '{0}' have invalid file names and are not compiled", sParseNotOK)), "Files Not Compiled", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' Trims the array to the number of scripts parsed. With none parsed it becomes an empty
        ' array with upper bound -1, not Nothing.
        ReDim Preserve asParsedPaths(nParsedPathCount - 1)


    End Sub

    '******************************************************************************
    '* Method:      IsNETConstant
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Return if the specified token is a .Net constant
    '*
    '* Parameters:  ByVal sToken As String
    '*              ByRef oType As Type
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Public Function IsNETConstant(ByVal sToken As String, ByRef oType As Type) As Boolean

        Dim sNativeStackTrace As String = String.Empty

        Try
            ' oType is cleared first, so a False result never leaves a type from an earlier call.
            oType = Nothing
            Return Editor.TextEditorControl.IsValidConstant(sToken, oType)   'VT base version

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      GetArgType
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Get the argument types for the function
    '*
    '* Parameters:  Byval sScriptPath As String
    '*              Byval sFuncName As String
    '*              Byval nNumArgs As Integer,
    '*              Byval bLinkToCustom As Boolean,
    '*              ByRef aoArgTypes() As Type,
    '*              ByRef oReturnType As Type,
    '*              ByRef bFoundMethod As Boolean
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Public Function GetArgType( _
        ByVal sScriptPath As String, _
        ByVal sFuncName As String, _
        ByVal nNumArgs As Integer, _
        ByVal bLinkToCustom As Boolean, _
        ByRef aoArgTypes() As Type, _
        ByRef oReturnType As Type, _
        ByRef bFoundMethod As Boolean) As Boolean


        Dim sNativeStackTrace As String = String.Empty

        Try
            '   System.type instead of VB type
            Dim asIdentifers() As Editor.CMethodSignature

            '   mscorlib has int, bool, double datatype as Sting for .Net Frame
            '   VelmeVik80 includes Editor SDK with these types
            '   but int, bool, double must be parameter. VT doen't return a int, bool, double

            '   arrays of built in type and strings
            If Not Editor.TextEditorControl.GetSignatures(sFuncName, asIdentifers) Then Return False

            ' bFoundMethod is True once the name has any signature, even if no overload matches
            ' the argument count and types.
            bFoundMethod = True

            For nMethod As Integer = 0 To asIdentifers.Length - 1

                '   number of argumnet equal to
                If asIdentifers(nMethod).ParamTypes.Length <> nNumArgs Then Continue For

                ' An overload is considered only when its parameter count equals nNumArgs.
                Dim bMatchType As Boolean = True
                ' An argument type of Nothing matches any parameter. A known type must be the
                ' exact same Type, with no widening.
                For nParamType As Integer = 0 To asIdentifers(nMethod).ParamTypes.Length - 1
                    'match the arguement type of existing method and casting arguemnt if input argument is nothing
                    bMatchType = bMatchType AndAlso ((aoArgTypes(nParamType) Is Nothing) OrElse aoArgTypes(nParamType) Is asIdentifers(nMethod).ParamTypes(nParamType))

                Next
                If bMatchType Then
                    ' On a match, the caller's array is replaced by the signature's parameter
                    ' types, so arguments whose type was unknown get it filled in.
                    aoArgTypes = asIdentifers(nMethod).ParamTypes
                    oReturnType = asIdentifers(nMethod).ReturnType
                    Return True
                End If

            Next nMethod

            Return False

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)

        Finally
        End Try
    End Function

    Public Function IsOmniLanguageKeyword(ByVal sToken As String) As Boolean
        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim asIdentifers() As Editor.CMethodSignature 'type data

            '  Initialize function declaration
            '   mscorlib has int, bool, double datatype as Sting for .Net Frame
            '   VelmeVik80 includes Editor SDK with these types
            '   but int, bool, double must be parameter. VT doen't return a int, bool, double


            '   arrays of built in type and strings
            If Editor.TextEditorControl.GetSignatures(sToken, asIdentifers) Then Return True

            Return False

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)

        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      GetVBAArgType
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Get the VBA argument types for the function
    '*
    '* Parameters:  Byval sScriptPath As String
    '*              Byval sFuncName As String
    '*              Byval nNumArgs As Integer,
    '*              Byval bLinkToCustom As Boolean,
    '*              ByRef aoArgTypes() As Type,
    '*              ByRef oReturnType As Type,
    '*              ByRef bFoundMethod As Boolean
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Public Function GetVBAArgType(ByVal sScriptPath As String, _
                                  ByVal sFuncName As String, _
                                  ByVal nNumArgs As Integer, _
                                  ByVal bLinkToCustom As Boolean, _
                                  ByRef aoArgTypes() As Type, _
                                  ByRef oReturnType As Type, _
                                  ByRef bFoundMethod As Boolean) As Boolean

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim bRetVal As Boolean
            Dim oCompiler As CVBCompiler
            Dim nArg As Integer
            Dim sPath As String

            bFoundMethod = False
            ' A script in a global directory looks for a same-named script in Indicators; any
            ' other script looks in its own directory.
            If IsGlobalDirectory(System.IO.Path.GetDirectoryName(sScriptPath)) Then
                sPath = AppPath() & VBA_DIRECTORY & GetScriptDirectory(enumVBAScriptType.enuIndicators, "") & "\" & sFuncName & VBA_EXTENSION
            Else
                sPath = System.IO.Path.GetDirectoryName(sScriptPath) & "\" & sFuncName & VBA_EXTENSION
            End If
            '******************************************************************************
            '*  If there is a file with the requested name in the same directory, then
            '*  attempt to gather all kinds of VBA specific shortcuts - the args for
            '*  example.  This is a total hack, but supports the situation when the
            '*  argument types we want aren't part of the VT DLL (especially float and
            '*  int), but indicator functions are being passed in (SBR(x, y)).
            '******************************************************************************
            If IO.File.Exists(sPath) Then
                ' A script file with that name is treated as a script function. Every argument is
                ' typed Single and the return type is Single(), with no look at the script itself.
                ReDim aoArgTypes(nNumArgs - 1)
                For nArg = 0 To nNumArgs - 1
                    aoArgTypes(nArg) = GetType(Single)
                Next nArg
                oReturnType = GetType(Single())
                bFoundMethod = True
                Return True
            End If

            '  Initialize function declaration
            oCompiler = mcolVBCompilers(ScriptNameFix(AppName() & "_" & PREFIX & AppName() & "_" & msGLOBAL))
            ' Requires the Global compiler to be registered. Its assembly is searched first, in
            ' the module "_mod" plus the function name, which is the same module name ParseScript
            ' gives the parser.
            bRetVal = oCompiler.MethodInfoFromAssembly(MODULEPREFIX & sFuncName, sFuncName, nNumArgs, aoArgTypes, oReturnType, bFoundMethod)
            If bFoundMethod Then
                Return bRetVal
            End If

            '  Figure out return value, parameter types and usage
            If bLinkToCustom Then
                ' With bLinkToCustom set, every compiler is searched, the Global one included, and
                ' the first hit in key order wins.
                For Each oCompiler In mcolVBCompilers.Values
                    bRetVal = oCompiler.MethodInfoFromAssembly(MODULEPREFIX & sFuncName, sFuncName, nNumArgs, aoArgTypes, oReturnType, bFoundMethod)
                    If bFoundMethod Then
                        Return bRetVal
                    End If
                Next oCompiler
            End If
            '******************************************************************************
            '*  If we're here, then we couldn't find a match
            '******************************************************************************

            ReDim aoArgTypes(-1)
            ' When nothing matches, the argument array is left empty and the return type is
            ' Nothing.
            oReturnType = Nothing
            Return False

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Prefixes each line of parser errors with the script file name, giving the same "FileName:
    ''' ...;" form as runtime errors.
    ''' </summary>
    Private Function FormParsingErrors(ByVal sPerror As String, ByVal sFileName As String) As String
        Dim sParseError() As String
        Dim itmCount As Integer
        Dim sTempFormatedError As String = Nothing

        sParseError = Split(sPerror, vbCrLf)
        ' Input without vbCrLf is returned as it is.
        If sParseError.Length <= 1 Then
            'No more formating is needed
            sTempFormatedError = sPerror
        Else
            'formating the error in the way that files are not listed out any more
            For itmCount = 0 To sParseError.Length - 2
                sTempFormatedError = sTempFormatedError & "FileName: " & sFileName
                sTempFormatedError = sTempFormatedError & "; " & sParseError(itmCount).Trim() & vbCrLf
            Next
        End If

        Return sTempFormatedError
    End Function


    '******************************************************************************
    '* Method:      UpdateDelegates
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Find all methods that match the specified signatures, and map static
    '*              delegate variables to those methods.
    '*
    '* Parameters: ByVal nCompileType As enuVBACompileProject
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Nothing
    '*
    '*
    '******************************************************************************
    Public Sub UpdateDelegates(ByVal nCompileType As enuVBACompileProject)

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim i As enumNotifyPriority
            Dim oCompileNotify As ICompileNotification
            Dim oRuntimeNotify As IOTVBAScriptNotify

            '  Find all methods that match the specified signature, and map
            '   static delegate variables to those methods.
            goProcess.ProcessMajor = "Updating Delegates"
            ' All compile-notification objects rebind first. The runtime listeners told below
            ' therefore already see the new delegates.
            For Each oCompileNotify In mcolCompileNotification.Values
                oCompileNotify.UpdateDelegate(nCompileType)
            Next
            goProcess.ProcessMajor = ""

            '  Fire "changed" events in reverse order
            For i = enumNotifyPriority.Last To enumNotifyPriority.First Step CType(-1, enumNotifyPriority)
                For Each oRuntimeNotify In mcolNotify.Values
                    If oRuntimeNotify.VBAScriptNotifyPriority = i Then
                        oRuntimeNotify.DelegatesUpdated(nCompileType)
                    End If
                Next
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Tells every runtime listener about all current scripts and their types, followed by a final
    ''' call, each time in reverse priority.
    ''' </summary>
    Private Sub NotifyAllChanges()
        Dim anScriptTypes() As enumVBAScriptType
        Dim asAssembly() As String
        Dim asScriptFiles() As String
        Dim nPriority As enumNotifyPriority
        Dim oNotification As IOTVBAScriptNotify
        Dim i As Integer
        Dim nTotalScripts As Integer

        asScriptFiles = GetScriptFiles(enumVBAScriptType.enuAllScriptTypes)
        nTotalScripts = asScriptFiles.Length
        ' With no script files, no listener is called at all.
        If nTotalScripts > 0 Then
            ReDim anScriptTypes(nTotalScripts - 1)
            ReDim asAssembly(nTotalScripts - 1)
            For i = 0 To nTotalScripts - 1
                anScriptTypes(i) = DetermineScriptType(asScriptFiles(i))
                ' The ProgID is "" for every type except indicators, systems, stops, filters and
                ' measurements. The type and ProgID arrays stay index-aligned with asScriptFiles.
                asAssembly(i) = GetVBAProgID(asScriptFiles(i), anScriptTypes(i))
            Next i
            '  Fire "changed" events in reverse order
            For nPriority = enumNotifyPriority.Last To enumNotifyPriority.First Step CType(-1, enumNotifyPriority)
                For Each oNotification In mcolNotify.Values
                    If oNotification.VBAScriptNotifyPriority = nPriority Then
                        oNotification.VBAScriptChanged(anScriptTypes, asAssembly)
                    End If
                Next
            Next nPriority
            '  Fire the final "changed" call in reverse order
            For nPriority = enumNotifyPriority.Last To enumNotifyPriority.First Step CType(-1, enumNotifyPriority)
                For Each oNotification In mcolNotify.Values
                    If oNotification.VBAScriptNotifyPriority = nPriority Then
                        oNotification.VBAScriptChangedFinalCall()
                    End If
                Next
            Next nPriority
        End If

    End Sub

    '******************************************************************************
    '* Method:      AddVBCompiler
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Add to the mcolVBCompilers collection
    '*
    '* Parameters: ByVal oVBCompiler As CVBCompiler
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Nothing
    '*
    '*
    '******************************************************************************
    Friend Sub AddVBCompiler(ByVal oVBCompiler As CVBCompiler)
        mcolVBCompilers.Item(oVBCompiler.NameSpaceName) = oVBCompiler
    End Sub

    '******************************************************************************
    '* Method:      UpdateDalrizaScripts
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Check if there is a new auto update available,
    '                replace the installed Stops, Indicators and MyProject scripts
    '                Notify the user about the update IF AT LEAST one set of scripts has been updated
    '*
    '* Parameters:
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns:
    '*
    '*
    '******************************************************************************
    Friend Shared Sub UpdateDalrizaScripts()
        '******************************************************************************
        '* Update Stops
        '******************************************************************************
        Dim oUtility As New CUtility
        Dim sPath As String

        '******************************************************************************
        '* Copy and replace the new scripts
        '******************************************************************************
        sPath = AppPath() & VBA_DIRECTORY & GetScriptDirectory(enumVBAScriptType.enuStops, "") & "\"

        ' Each script set passes its own version key name and message text, so the three sets are
        ' handled independently.
        oUtility.ReplaceFiles(sPath, "ReplacedScriptFiles", VBA_EXTENSION, AppPath() & "\\VelmeVik.otd", "INI", "StopsVersion", TL("Dalriza has made some important improvements to the installed OmniLanguage Stops Scripts:"), TL("Replaced Scripts"))

        '******************************************************************************
        '* Update Indicators
        '******************************************************************************

        sPath = AppPath() & VBA_DIRECTORY & GetScriptDirectory(enumVBAScriptType.enuIndicators, "") & "\"

        oUtility.ReplaceFiles(sPath, "ReplacedScriptFiles", VBA_EXTENSION, AppPath() & "\\VelmeVik.otd", "INI", "IndicatorsVersion", TL("Dalriza has made some important improvements to the installed OmniLanguage Indicators Scripts:"), TL("Replaced Scripts"))

        '******************************************************************************
        '* Update Demos
        '******************************************************************************
        sPath = AppPath() & VBA_DIRECTORY & "\MyProject\"

        oUtility.ReplaceFiles(sPath, "ReplacedScriptFiles", VBA_EXTENSION, AppPath() & "\\VelmeVik.otd", "INI", "DemoVersion", TL("Dalriza has made some important improvements to the installed OmniLanguage MyProject Scripts:"), TL("Replaced Scripts"))

    End Sub

    '******************************************************************************
    '* Method:      MakeValidVBAFileName
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Make valid filename from the specified id
    '*
    '* Parameters: ByVal sString As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Public Shared Function MakeValidVBAFileName(ByVal sString As String) As String

        Dim sNativeStackTrace As String = String.Empty

        Try
            Return CheckReservedFileName(MakeValidUniqueVBAIdentifier(sString))

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function
    '******************************************************************************
    '* Method:      MakeValidUniqueVBAIdentifier
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: 1)  Adding a prefix to keep the identifier unique
    '*              2)  Replace invalid characters by _charcode_
    '*              3)  Double any _ so reversing is easier!
    '*
    '* Parameters: ByVal sString As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Public Shared Function MakeValidUniqueVBAIdentifier(ByVal sString As String) As String

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim anChar() As Char
            Dim nPos As Integer
            Dim sNew As String

            anChar = sString.ToCharArray
            ' The encoding starts with "_". Letters and digits are copied as they are, "_" is
            ' doubled, and any other character becomes "_" + its decimal character code + "_". For
            ' example, "My Script_1" becomes "_My_32_Script__1". An empty string gives "_".
            ' Char.IsLetterOrDigit also keeps non-ASCII letters and digits unencoded.
            sNew = "_"

            For nPos = 0 To sString.Length - 1
                'The unicode escape (_x00200b_) cannot be used since it gives invalid characters,
                'so the encoding is customized completely
                If Char.IsLetterOrDigit(anChar(nPos)) Then
                    sNew = sNew & anChar(nPos)
                ElseIf (anChar(nPos) = "_"c) Then
                    sNew = sNew & "__"
                Else
                    ' The decimal code between single underscores cannot be confused with a
                    ' literal underscore, because a literal "_" is always written as "__".
                    sNew = sNew & "_" & AscW(anChar(nPos)).ToString & "_"
                End If
            Next nPos
            MakeValidUniqueVBAIdentifier = sNew

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '
    '******************************************************************************
    '* Method:      RestoreFromUniqueVBAIdentifier
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Reverse the process of taking a name to a name that can be an
    '*              identifier in .Net
    '*
    '* Parameters: ByVal sString As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Public Shared Function RestoreFromUniqueVBAIdentifier(ByVal sString As String) As String

        Dim sNativeStackTrace As String = String.Empty

        Try

            Dim anChar() As Char
            Dim nPos As Integer
            Dim sCharCode As String = Nothing
            Dim sNew As String
            Dim nState As enuVBAIdentifierState

            If sString.Length = 0 Then
                RestoreFromUniqueVBAIdentifier = ""
                Exit Function
            End If
            '  Ignore if not identifier
            If sString.Chars(0) <> "_"c Then
                ' Names without the leading "_" were never encoded and are returned unchanged, so
                ' plain names pass through.
                RestoreFromUniqueVBAIdentifier = sString
                Exit Function
            End If
            anChar = sString.ToCharArray
            sNew = ""
            ' Decoding reverses MakeValidUniqueVBAIdentifier. For example, "_My_32_Script__1"
            ' gives "My Script_1": the first "_" is skipped, "__" becomes "_", and "_32_" becomes
            ' the character with code 32.
            nState = enuVBAIdentifierState.enuNone
            '******************************************************************************
            '*  Default to skipping the first character '_'
            '******************************************************************************
            For nPos = 1 To sString.Length - 1
                Select Case nState
                    '******************************************************************************
                    '*  Start New Char, assume valid char or digit
                    '******************************************************************************
                    Case enuVBAIdentifierState.enuNone
                        If Char.IsLetterOrDigit(anChar(nPos)) Then
                            sNew = sNew & anChar(nPos)
                        ElseIf anChar(nPos) = "_"c Then
                            nState = enuVBAIdentifierState.enuUnderscore
                        Else
                            ' A character that the encoding cannot produce at the start of a token
                            ' makes the whole input be returned unchanged rather than half
                            ' decoded.
                            RestoreFromUniqueVBAIdentifier = sString
                            Exit Function
                        End If
                        '******************************************************************************
                        '*  Have underscore, expect another underscore or a digit
                        '******************************************************************************
                    Case enuVBAIdentifierState.enuUnderscore
                        If anChar(nPos) = "_"c Then
                            sNew = sNew & "_"
                            nState = enuVBAIdentifierState.enuNone
                        ElseIf Char.IsDigit(anChar(nPos)) Then
                            sCharCode = sCharCode & anChar(nPos)
                            nState = enuVBAIdentifierState.enuCharCode
                        Else
                            RestoreFromUniqueVBAIdentifier = sString
                            Exit Function
                        End If
                        '******************************************************************************
                        '*  Have a number, expect more numbers or an underscore
                        '******************************************************************************
                    Case enuVBAIdentifierState.enuCharCode
                        If anChar(nPos) = "_"c Then
                            ' The collected digits are a decimal UTF-16 code. Only a closing "_"
                            ' ends the code.
                            sNew = sNew & ChrW(Integer.Parse(sCharCode))
                            sCharCode = ""
                            nState = enuVBAIdentifierState.enuNone
                        ElseIf Char.IsDigit(anChar(nPos)) Then
                            sCharCode = sCharCode & anChar(nPos)
                        End If
                    Case Else
                        RestoreFromUniqueVBAIdentifier = sString
                        Exit Function
                End Select
            Next nPos
            ' An input of just "_" decodes to "".
            RestoreFromUniqueVBAIdentifier = sNew

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      IsValidNETName
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Check if the name is a valid .Net name
    '*
    '* Parameters: ByVal sName As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Public Shared Function IsValidNETName(ByVal sName As String) As Boolean

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim oRegExp As Regex
            '  No leading digits
            '  No special characters other than underline
            '   .Net itself may be more than letters and underline.  VB9 is more restrict to letters and underline)
            Dim sExpression As String = "^[a-zA-Z]\w*$"

            '  Check if the name is valid
            oRegExp = New Regex(sExpression, RegexOptions.IgnoreCase)
            ' Leading and trailing spaces are ignored. After the first letter, \w also allows
            ' underscores and non-ASCII letters and digits.
            Return oRegExp.IsMatch(sName.Trim)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      IsValidFileName
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Check if the file name complies with file naming rules
    '*
    '* Parameters: ByVal sName As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Public Shared Function IsValidFileName(ByVal sName As String) As Boolean

        Dim sNativeStackTrace As String = String.Empty

        Try
            '  Check if the script name is a reserved name
            If IsDalrizaKeyword(sName) Then Return False

            Dim oRegExp As Regex
            '  No leading digits
            '  Letters, digits and underline only
            Dim sExpression As String = "^[_a-z][a-z0-9_]*$"

            '  Check if the name is valid
            oRegExp = New Regex(sExpression, RegexOptions.IgnoreCase)
            ' Unlike IsValidNETName, a leading underscore is allowed. For example, "_Trend2"
            ' passes and "2Trend" fails. The keyword check above uses the untrimmed name.
            Return oRegExp.IsMatch(sName.Trim)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      IsDalrizaKeyword
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Check to see if a name is a reserved keyword
    '*
    '* Parameters: ByVal sName As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Public Shared Function IsDalrizaKeyword(ByVal sName As String) As Boolean

        Dim sNativeStackTrace As String = String.Empty

        Try
            If Editor.TextEditorControl.IsValidKeyWord(sName) Then
                '  Check if the function name is a reserved name
                Return True
            End If

            Return False


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)

        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      ScriptNameFix
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Replace invalid characters with "_" so it can be a filename
    '*
    '* Parameters: ByVal sString As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Public Shared Function ScriptNameFix(ByVal sString As String) As String

        Dim sNativeStackTrace As String = String.Empty

        Try
            ScriptNameFix = ScriptNameFix(sString, True)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' With bUnderscoreReplace set to False, underscores stay single, so a replaced character and
    ''' an original "_" look the same.
    ''' </summary>
    Public Shared Function ScriptNameFix(ByVal sString As String, ByVal bUnderscoreReplace As Boolean) As String
        Dim sNativeStackTrace As String = String.Empty

        Try
            ' Nothing and "" are returned unchanged.
            If sString Is Nothing OrElse sString.Length = 0 Then
                Return sString
            End If
            '  Optionally replace _ with __
            If bUnderscoreReplace Then
                ' Doubling comes first, so an original "_" and a replaced character stay
                ' distinguishable. For example, "a_b c" becomes "a__b_c".
                sString = sString.Replace("_", "__")
            End If
            '  Replace any invalid chars with _
            sString = Regex.Replace(sString, "[^A-Z_0-9]{1}", "_", RegexOptions.IgnoreCase)
            '  Prefix any leading digit with _
            sString = Regex.Replace(sString, "^([0-9])", "_$&", RegexOptions.IgnoreCase)
            ' A leading digit gets a "_" prefix, so "1x" becomes "_1x".
            Return sString
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      ConvertErrorMsgIntoString
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Convert Error Messaage into String
    '*
    '* Parameters: ByVal aoErrMsg() As VBAErrorMsg
    '*             ByVal bShowLineNum As Boolean
    '*             ByVal bShowDesc As Boolean
    '*             ByVal sFileType As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Public Shared Function ConvertErrorMsgIntoString(ByVal aoErrMsg() As VBAErrorMsg, ByVal bShowLineNum As Boolean, ByVal bShowDesc As Boolean, ByVal sFileType As String) As String

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim nIndex As Integer
            Dim sMessage As String = ""

            ' Nothing gives "". Each entry produces one line ending in vbCrLf.
            If aoErrMsg Is Nothing Then Return ""
            For nIndex = 0 To aoErrMsg.Length - 1
                sMessage = sMessage & TL(" %1: %2", sFileType, aoErrMsg(nIndex).sName)
                If bShowLineNum Then
                    sMessage = sMessage & "; " & TL(" Line Num : %1", aoErrMsg(nIndex).nLine)
                End If
                If bShowDesc Then
                    sMessage = sMessage & "; " & TL(" Description: %1", aoErrMsg(nIndex).sDescription)
                End If
                sMessage = sMessage & vbCrLf
            Next nIndex
            Return sMessage

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' The scripts a build's error log names ("FileName: x; Line: n; description" lines), one entry
    ''' each, with its first error's line and description.
    ''' </summary>
    Public Shared Function GetFailedFileVBAErrorMsg(ByVal sErrorLog As String) As VBAErrorMsg()
        Dim colErrors As New List(Of VBAErrorMsg)
        If sErrorLog Is Nothing Then Return colErrors.ToArray
        For Each oMatch As Match In Regex.Matches(sErrorLog, "^\s*" & sERRORFILENAME & sERRORVALUESEP & "\s*([^" & sERRORITEMSEP & "\r\n]*)" & sERRORITEMSEP & "\s*(?:" & sERRORLINE & sERRORVALUESEP & "?\s*(\d+)[" & sERRORITEMSEP & ",]?)?\s*(.*?)\s*$", RegexOptions.Multiline)
            Dim sName As String = oMatch.Groups(1).Value.Trim
            If sName.Length = 0 OrElse colErrors.Exists(Function(t) String.Equals(t.sName, sName, StringComparison.OrdinalIgnoreCase)) Then Continue For
            Dim tError As VBAErrorMsg
            tError.sName = sName
            If oMatch.Groups(2).Success Then tError.nLine = CInt(oMatch.Groups(2).Value)
            tError.sDescription = oMatch.Groups(3).Value
            colErrors.Add(tError)
        Next
        Return colErrors.ToArray
    End Function
    '******************************************************************************
    '* Method:      GetInstance
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description:
    '*
    '* Parameters:
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: CIDE
    '*
    '*
    '******************************************************************************
    Public Shared Function GetInstance() As CIDE

        Dim sNativeStackTrace As String = String.Empty

        Try
            ' Returns Nothing after Dispose.
            Return goIDE
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      GetScriptDirectory
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Returns name of the directory where a script of the given type
    '*              and project should be stored.
    '*
    '*
    '* Parameters: ByVal nScriptType As enumVBAScriptType
    '*             ByVal sProject As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************

    Public Shared Function GetScriptDirectory(ByVal nScriptType As enumVBAScriptType, ByVal sProject As String) As String

        Dim sNativeStackTrace As String = String.Empty

        Try
            Select Case nScriptType
                Case enumVBAScriptType.enuIndicators
                    GetScriptDirectory = "\Indicators"
                Case enumVBAScriptType.enuSystems
                    GetScriptDirectory = "\Systems"
                Case enumVBAScriptType.enuStops
                    GetScriptDirectory = "\Stops"
                Case enumVBAScriptType.enuNamedFormula
                    GetScriptDirectory = "\NamedFormulas"
                Case enumVBAScriptType.enuStrategyFloat
                    GetScriptDirectory = "\Strategies\" & sProject & "\Float"
                ' Filters share the strategy Boolean folder.
                Case enumVBAScriptType.enuStrategyBool, enumVBAScriptType.enuFilters
                    GetScriptDirectory = "\Strategies\" & sProject & "\Boolean"
                Case enumVBAScriptType.enuTechnicalFormula
                    GetScriptDirectory = "\Lists\" & sProject
                Case enumVBAScriptType.enuMeasurements
                    GetScriptDirectory = "\Measurements"
                Case enumVBAScriptType.enuOmniPilot
                    GetScriptDirectory = "\OmniPilot"
                Case enumVBAScriptType.enuColorCharts
                    ' IIf evaluates both branches; with an empty project the type's root folder is
                    ' returned. For example, "" gives "\ColorCharts" and "P" gives
                    ' "\ColorCharts\P".
                    GetScriptDirectory = VBA_COLORCHARTS & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuSetups
                    GetScriptDirectory = VBA_SETUPS & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuTradePlans
                    GetScriptDirectory = VBA_TRADEPLANS & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuOptionsTargets
                    GetScriptDirectory = VBA_OPTIONTARGETS
                Case enumVBAScriptType.enuTradeScopeFloat
                    GetScriptDirectory = "\TradeScopes\" & sProject & "\Float"
                Case enumVBAScriptType.enuTradeScopeBool
                    GetScriptDirectory = "\TradeScopes\" & sProject & "\Boolean"
                ' Unknown types give "\", the VBA root.
                Case Else
                    '  Something that won't be recognized - like all scripts
                    GetScriptDirectory = "\"
            End Select

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      GetScriptDirective
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Returns name of the script type directive
    '*
    '* Parameters: ByVal nScriptType As enumVBAScriptType
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Public Shared Function GetScriptDirective(ByVal nScriptType As enumVBAScriptType) As String

        Dim sNativeStackTrace As String = String.Empty

        Try
            Select Case nScriptType
                Case enumVBAScriptType.enuIndicators
                    GetScriptDirective = "#Indicator"
                Case enumVBAScriptType.enuSystems
                    GetScriptDirective = "#System"
                Case enumVBAScriptType.enuStops
                    GetScriptDirective = "#Stop"
                Case enumVBAScriptType.enuNamedFormula
                    GetScriptDirective = "#NamedFormula"
                Case enumVBAScriptType.enuStrategyFloat
                    ' Strategy and trade scope types share "#Float" and "#Boolean", so
                    ' DetermineScriptType picks whichever comes first in enum order.
                    GetScriptDirective = "#Float"
                Case enumVBAScriptType.enuStrategyBool
                    GetScriptDirective = "#Boolean"
                Case enumVBAScriptType.enuFilters
                    GetScriptDirective = "#Filter"
                Case enumVBAScriptType.enuColorCharts
                    GetScriptDirective = "#ColorCharts"
                Case enumVBAScriptType.enuTradePlans
                    GetScriptDirective = "#TradePlans"
                Case enumVBAScriptType.enuSetups
                    GetScriptDirective = "#Setups"
                Case enumVBAScriptType.enuTechnicalFormula
                    GetScriptDirective = "#TechnicalFormula"
                Case enumVBAScriptType.enuMeasurements
                    GetScriptDirective = "#Measurement"
                Case enumVBAScriptType.enuOmniPilot
                    GetScriptDirective = "#OmniPilot"
                Case enumVBAScriptType.enuOptionsTargets
                    GetScriptDirective = "#OptionTargets"
                Case enumVBAScriptType.enuTradeScopeFloat
                    GetScriptDirective = "#Float"
                Case enumVBAScriptType.enuTradeScopeBool
                    GetScriptDirective = "#Boolean"
                ' Types without a directive return "" and are skipped by the directive search.
                Case Else
                    '  Compiler directive not required for now
                    GetScriptDirective = ""
            End Select

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function


    '******************************************************************************
    '* Method:      DetermineScriptType
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Determine Script Type
    '*
    '* Parameters: ByVal sPath As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: enumVBAScriptType
    '*
    '*
    '******************************************************************************
    Public Shared Function DetermineScriptType(ByVal sPath As String) As enumVBAScriptType

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim sScriptDirective As String
            Dim sDirectories As String
            Dim sCurrentDirectory As String
            Dim sCurrentDirectory2 As String
            Dim nScriptType As enumVBAScriptType
            Dim sSource As String

            ' Only .txt and .vb files have a type, and the extension comparison ignores case.
            If StrComp(System.IO.Path.GetExtension(sPath), VBA_EXTENSION, vbTextCompare) <> 0 AndAlso StrComp(System.IO.Path.GetExtension(sPath), VBNET_EXTENSION, vbTextCompare) <> 0 Then
                Return enumVBAScriptType.enuNone
            End If

            sDirectories = AppPath() & VBA_DIRECTORY
            sCurrentDirectory = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(sPath))
            sCurrentDirectory2 = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(sPath)))
            ' Assumes the types from enuIndicators to enuTradeScopeBool form one contiguous range;
            ' a type outside it is never detected. The first type whose directory matches wins, so
            ' the loop order decides between types that share a folder.
            For nScriptType = enumVBAScriptType.enuIndicators To enumVBAScriptType.enuTradeScopeBool
                ' Technical formulas are never matched by folder and fall through to the directive
                ' check.
                If nScriptType = enumVBAScriptType.enuTechnicalFormula Then Continue For
                ' Three matches are tried. The first is the parent folder alone, such as
                ' "\Indicators". The second is the full parent path with the parent folder as
                ' project, such as "\ColorCharts\P". The third is the full parent path with the
                ' grandparent folder as project, such as "\Strategies\P\Float".
                If SamePath("\" & sCurrentDirectory, GetScriptDirectory(nScriptType, "")) OrElse SamePath(System.IO.Path.GetDirectoryName(sPath), sDirectories & GetScriptDirectory(nScriptType, sCurrentDirectory)) _
                    OrElse SamePath(System.IO.Path.GetDirectoryName(sPath), sDirectories & GetScriptDirectory(nScriptType, sCurrentDirectory2)) Then
                    Return nScriptType
                End If
            Next
            ' Parsed copies in Temp get no type. This check comes before the file is read.
            If SamePath(System.IO.Path.GetDirectoryName(sPath), sDirectories & VBA_TEMPDIRECTORY) Then
                Return enumVBAScriptType.enuNone
            End If

            ' From here on the script text decides the type, so files in any other folder are
            ' typed by their directive.
            sSource = CFile.Load(sPath)

            For nScriptType = enumVBAScriptType.enuIndicators To enumVBAScriptType.enuTradeScopeBool
                sScriptDirective = GetScriptDirective(nScriptType)
                If sScriptDirective.Length > 0 Then
                    ' A directive counts at the start of any line, after optional whitespace and
                    ' optionally after a comment mark "'", and case is ignored. For example, "
                    ' '#Indicator" matches enuIndicators. A directive shared by two types resolves
                    ' to whichever comes first in the loop.
                    If Regex.IsMatch(sSource, "^\s*" & sScriptDirective, RegexOptions.Multiline Or RegexOptions.IgnoreCase) OrElse Regex.IsMatch(sSource, "^\s*'" & sScriptDirective, RegexOptions.Multiline Or RegexOptions.IgnoreCase) Then
                        Return nScriptType
                    End If
                End If
            Next
            Log("No VBA script type defined for: '" & sPath & "'. This file will be ignored")

            Return enumVBAScriptType.enuNone

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try

    End Function

    '******************************************************************************
    '* Method:      DetermineScriptTypeFromFunctionName
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Determine script type from function name
    '*
    '* Parameters: ByVal sFunctionName As String
    '*             ByVal sDirectory As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: enumVBAScriptType
    '*
    '*
    '******************************************************************************
    Public Shared Function DetermineScriptTypeFromFunctionName(ByVal sFunctionName As String, ByVal sDirectory As String) As enumVBAScriptType

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim sScriptPath As String
            Dim nIndex As Integer
            Dim nScriptType As enumVBAScriptType
            Dim sPath As String

            '******************************************************************************
            '*  Try to find the source for VBNet highlevel functions
            '******************************************************************************
            sPath = sDirectory & "\" & sFunctionName & VBA_EXTENSION
            ' The caller's directory is tried first, with .txt before .vb.
            If IO.File.Exists(sPath) Then
                DetermineScriptTypeFromFunctionName = DetermineScriptType(sPath)
                Exit Function
            End If
            sPath = sDirectory & "\" & sFunctionName & VBNET_EXTENSION
            If IO.File.Exists(sPath) Then
                DetermineScriptTypeFromFunctionName = DetermineScriptType(sPath)
                Exit Function
            End If
            '******************************************************************************
            '*  Loop throug all possible directories, looking for a file of the specificed name
            '******************************************************************************
            nIndex = InStr(sDirectory, VBA_DIRECTORY & "\", CompareMethod.Text) - 1
            ' Finds the VBA root inside sDirectory. For "C:\App\VBA\Indicators", "\VBA\" is at
            ' 1-based position 7, so nIndex is 6 and sScriptPath becomes "C:\App\VBA". sDirectory
            ' must contain "\VBA\".
            sScriptPath = sDirectory.Substring(0, nIndex + VBA_DIRECTORY.Length)

            ' Next, each type's top-level folder is tried in enum order, with an empty project
            ' name.
            For nScriptType = enumVBAScriptType.enuIndicators To enumVBAScriptType.enuTradeScopeBool
                sPath = sScriptPath & GetScriptDirectory(nScriptType, "") & "\" & sFunctionName & VBA_EXTENSION
                If IO.File.Exists(sPath) Then
                    DetermineScriptTypeFromFunctionName = DetermineScriptType(sPath)
                    Exit Function
                End If
                sPath = sScriptPath & GetScriptDirectory(nScriptType, "") & "\" & sFunctionName & VBNET_EXTENSION
                If IO.File.Exists(sPath) Then
                    DetermineScriptTypeFromFunctionName = DetermineScriptType(sPath)
                    Exit Function
                End If
            Next nScriptType
            '******************************************************************************
            '*  Unknown script type
            '******************************************************************************
            DetermineScriptTypeFromFunctionName = enumVBAScriptType.enuNone

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      GetVBAProgID
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Will convert a file path to a valid .Net assembly name.  Nothing
    '*              (even for different types of scripts) should map to the same name.
    '*              This will assume that the file is in the VBA directory or one of
    '*              its subdirectories
    '*
    '* Parameters: ByVal sPath
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Public Shared Function GetVBAProgID(ByVal sPath As String) As String

        Dim sNativeStackTrace As String = String.Empty

        Try
            Return GetVBAProgID(sPath, DetermineScriptType(sPath))

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      GetVBAProgID
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Get the VBA programming ID
    '*
    '* Parameters: ByVal sPath As String
    '*             ByVal nType As enumVBAScriptType
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Public Shared Function GetVBAProgID(ByVal sPath As String, ByVal nType As enumVBAScriptType) As String

        Dim sNativeStackTrace As String = String.Empty

        Try
            If nType = enumVBAScriptType.enuNone Then Return ""

            Select Case nType
                Case enumVBAScriptType.enuIndicators
                    ' For example, "...\Indicators\Trend.txt" gives "VBAIndicator.Trend". Only
                    ' indicators, systems, stops, filters and measurements get a ProgID; every
                    ' other type returns "".
                    Return VBAINDICATORID & System.IO.Path.GetFileNameWithoutExtension(sPath)
                Case enumVBAScriptType.enuSystems
                    Return VBASYSTEMID & System.IO.Path.GetFileNameWithoutExtension(sPath)
                Case enumVBAScriptType.enuStops
                    Return VBASTOPID & System.IO.Path.GetFileNameWithoutExtension(sPath)
                Case enumVBAScriptType.enuFilters
                    Return VBAFILTERID & System.IO.Path.GetFileNameWithoutExtension(sPath)
                Case enumVBAScriptType.enuMeasurements
                    Return VBAMEASUREMENTID & System.IO.Path.GetFileNameWithoutExtension(sPath)
                Case enumVBAScriptType.enuNamedFormula
                    Return ""
                Case enumVBAScriptType.enuTechnicalFormula
                    Return ""
                Case enumVBAScriptType.enuStrategyFloat
                    Return ""
                Case enumVBAScriptType.enuStrategyBool
                    Return ""
                Case enumVBAScriptType.enuColorCharts
                    Return ""
                Case enumVBAScriptType.enuSetups
                    Return ""
                Case enumVBAScriptType.enuOmniPilot
                    Return ""
                Case enumVBAScriptType.enuOptionsTargets
                    Return ""
                Case enumVBAScriptType.enuTradeScopeFloat
                    Return ""
                Case enumVBAScriptType.enuTradeScopeBool
                    Return ""
                Case enumVBAScriptType.enuNone
                    Return ""
                Case enumVBAScriptType.enuAllScriptTypes
                    Return ""
                Case Else
                    Return ""
            End Select

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)

        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      GetScriptFiles
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Returns an array of all *.txt files compatible with the specified
    '*              script type.  For enuAllScriptTypes, results are limited to top
    '*              level directories (custom projects, colorcharts, etc.) plus lists
    '*              and strategies.
    '*
    '* Parameters: ByVal nType As enumVBAScriptType
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String()
    '*
    '*
    '******************************************************************************
    Public Shared Function GetScriptFiles(ByVal nType As enumVBAScriptType) As String()

        Dim sNativeStackTrace As String = String.Empty
        Dim sProjects() As String
        Dim sScriptFiles() As String
        Dim sProjectScripts() As String
        Dim nTotalScripts As Integer

        Try


            If nType = enumVBAScriptType.enuAllScriptTypes Then
                '  Gather all the project directories
                ReDim sScriptFiles(-1)

                '  If the vba directory doesn't exist, then exit
                If Not IO.Directory.Exists(AppPath() & VBA_DIRECTORY) Then
                    GetScriptFiles = sScriptFiles
                    Exit Function
                End If

                '  Add scripts in subdirectories to self
                sProjects = System.IO.Directory.GetDirectories(AppPath() & VBA_DIRECTORY)
                Dim nProject As Integer
                For nProject = 0 To sProjects.Length - 1
                    ' Temp is skipped, so parsed copies are never listed.
                    If Not SamePath(sProjects(nProject), AppPath() & VBA_DIRECTORY & VBA_TEMPDIRECTORY) Then
                        ' Only files directly inside each top-level folder are found here. Lists
                        ' and strategies sit one level deeper and are added below.
                        sProjectScripts = GetScriptFiles(sProjects(nProject), True)
                        ' Growing the array to nTotalScripts + count - 1 leaves room for exactly
                        ' the new files. With zero new files its size does not change.
                        ReDim Preserve sScriptFiles(nTotalScripts + sProjectScripts.Length - 1)
                        Dim k As Integer
                        For k = 0 To sProjectScripts.Length - 1
                            sScriptFiles(nTotalScripts) = sProjectScripts(k)
                            nTotalScripts = nTotalScripts + 1
                        Next k
                    End If
                Next nProject

                '  Get lists
                sProjectScripts = GetScriptFilesForProject(enuVBACompileProject.enuListTemplates, "")
                ' The same grow-then-copy step appends the list scripts and then the strategy
                ' scripts at the end of the array.
                ReDim Preserve sScriptFiles(nTotalScripts + sProjectScripts.Length - 1)
                Array.Copy(sProjectScripts, 0, sScriptFiles, nTotalScripts, sProjectScripts.Length)
                nTotalScripts = nTotalScripts + sProjectScripts.Length

                '  Get strategies
                sProjectScripts = GetScriptFilesForProject(enuVBACompileProject.enuStrategyTemplates, "")
                ReDim Preserve sScriptFiles(nTotalScripts + sProjectScripts.Length - 1)
                Array.Copy(sProjectScripts, 0, sScriptFiles, nTotalScripts, sProjectScripts.Length)
                nTotalScripts = nTotalScripts + sProjectScripts.Length

                '  Trim to the number of scripts found
                ReDim Preserve sScriptFiles(nTotalScripts - 1)

            Else
                '  Gather specific type
                sScriptFiles = GetScriptFilesForSpecificType(nType, nType = enumVBAScriptType.enuOmniPilot)

            End If

            ' For project-based types, GetScriptFilesForSpecificType returns Nothing rather than
            ' an empty array. When nothing is found for all types, the array is empty after the
            ' final trim.
            Return sScriptFiles

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      GetScriptFilesGlobal
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Returns an array of all global *.txt files.
    '*
    '* Parameters: None
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String()
    '*
    '*
    '******************************************************************************
    Private Shared Function GetScriptFilesGlobal() As String()
        Dim sScriptFiles() As String
        Dim sGlobalScriptFiles() As String

        ReDim sScriptFiles(-1)
        sGlobalScriptFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuIndicators, True)
        ' Each step grows the array by the size of the new set and copies the set to the tail,
        ' starting at Length minus that size. An empty set leaves the array unchanged.
        ReDim Preserve sScriptFiles(sScriptFiles.Length + sGlobalScriptFiles.Length - 1)
        sGlobalScriptFiles.CopyTo(sScriptFiles, sScriptFiles.Length - sGlobalScriptFiles.Length)
        sGlobalScriptFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuSystems, True)
        ReDim Preserve sScriptFiles(sScriptFiles.Length + sGlobalScriptFiles.Length - 1)
        sGlobalScriptFiles.CopyTo(sScriptFiles, sScriptFiles.Length - sGlobalScriptFiles.Length)
        sGlobalScriptFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuStops, True)
        ReDim Preserve sScriptFiles(sScriptFiles.Length + sGlobalScriptFiles.Length - 1)
        sGlobalScriptFiles.CopyTo(sScriptFiles, sScriptFiles.Length - sGlobalScriptFiles.Length)
        sGlobalScriptFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuNamedFormula, True)
        ReDim Preserve sScriptFiles(sScriptFiles.Length + sGlobalScriptFiles.Length - 1)
        sGlobalScriptFiles.CopyTo(sScriptFiles, sScriptFiles.Length - sGlobalScriptFiles.Length)
        sGlobalScriptFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuOptionsTargets, True)
        ReDim Preserve sScriptFiles(sScriptFiles.Length + sGlobalScriptFiles.Length - 1)
        sGlobalScriptFiles.CopyTo(sScriptFiles, sScriptFiles.Length - sGlobalScriptFiles.Length)

        sGlobalScriptFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuMeasurements, True)
        ReDim Preserve sScriptFiles(sScriptFiles.Length + sGlobalScriptFiles.Length - 1)
        sGlobalScriptFiles.CopyTo(sScriptFiles, sScriptFiles.Length - sGlobalScriptFiles.Length)

        Return sScriptFiles

    End Function

    '******************************************************************************
    '* Method:      GetScriptFilesForSpecificType
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Gets All .txt files of the specified script type
    '*
    '* Parameters: ByVal nScriptType As enumVBAScriptType
    '*             ByVal bGlobalOnly As Boolean
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String()
    '*
    '*
    '******************************************************************************
    Private Shared Function GetScriptFilesForSpecificType(ByVal nScriptType As enumVBAScriptType, ByVal bGlobalOnly As Boolean) As String()
        '  Only individual project files are allowed - not all
        If nScriptType = enumVBAScriptType.enuAllScriptTypes Or _
            nScriptType = enumVBAScriptType.enuStrategyBool Or _
            nScriptType = enumVBAScriptType.enuStrategyFloat Or _
            nScriptType = enumVBAScriptType.enuTechnicalFormula Or _
            nScriptType = enumVBAScriptType.enuColorCharts Or _
            nScriptType = enumVBAScriptType.enuTradePlans Or _
            nScriptType = enumVBAScriptType.enuSetups Then
            ' Returns Nothing, not an empty array, for the types that live in per-project folders.
            Return Nothing
        End If
        '  Add the directory script files
        Dim i As Integer
        Dim j As Integer
        Dim sScriptFiles() As String
        Dim sTotalScriptFiles() As String
        Dim sDirectories() As String
        Dim nTotalScripts As Integer

        '  If the directory with all scripts exists, collect all of the scripts
        If IO.Directory.Exists(AppPath() & VBA_DIRECTORY) Then
            '  Get ALL the script directories
            sDirectories = System.IO.Directory.GetDirectories(AppPath() & VBA_DIRECTORY)

            '  Retrieve all of the scripts of the specified type withthe specified project
            For i = 0 To sDirectories.Length - 1

                '  Retrieve global scripts only if asked
                If Not bGlobalOnly OrElse IsGlobalDirectory(sDirectories(i)) Then
                    '  Retrieve scripts from this directory
                    sScriptFiles = GetScriptFiles(sDirectories(i), True)

                    '  Retrieve *just* the scripts for the specifiec directory
                    ReDim Preserve sTotalScriptFiles(nTotalScripts + sScriptFiles.Length - 1)
                    ' Every file in the folder is typed with DetermineScriptType, which may read
                    ' its text. The array is first grown for all of them and trimmed after
                    ' filtering.
                    For j = 0 To sScriptFiles.Length - 1
                        If DetermineScriptType(sScriptFiles(j)) = nScriptType Then
                            sTotalScriptFiles(nTotalScripts) = sScriptFiles(j)
                            nTotalScripts = nTotalScripts + 1
                        End If
                    Next j
                End If
            Next i
        End If

        '  Return the files
        ReDim Preserve sTotalScriptFiles(nTotalScripts - 1)
        ' When the VBA directory is missing, the ReDim of Nothing yields an empty array.
        Return sTotalScriptFiles

    End Function

    '******************************************************************************
    '* Method:      GetScriptFiles
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Returns an array of all *.txt files for sDirectory
    '*
    '* Parameters: ByVal sDirectory As String
    '             ByVal bIncludeVBNetFiles As Boolean
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String()
    '*
    '*
    '******************************************************************************
    Private Shared Function GetScriptFiles(ByVal sDirectory As String, ByVal bIncludeVBNetFiles As Boolean) As String()
        ' For search pattern in GetFiles() : * encopasses any series of characters and ? encompasses any single character
        Dim asFiles() As String
        Dim asNetFiles() As String

        '  Get .txt files in the specified directory, whatever the extension's case (the lists' technical formulas are saved as .TXT)
        asFiles = System.IO.Directory.GetFiles(sDirectory).Where(Function(sFile) String.Equals(System.IO.Path.GetExtension(sFile), VBA_EXTENSION, StringComparison.OrdinalIgnoreCase)).ToArray()

        '  Optionally add .vb files in the specified directory
        If bIncludeVBNetFiles Then
            ' .vb files are placed after the .txt files in the result.
            asNetFiles = System.IO.Directory.GetFiles(sDirectory, "*" & VBNET_EXTENSION)
            ReDim Preserve asFiles(asFiles.Length + asNetFiles.Length - 1)
            Array.Copy(asNetFiles, 0, asFiles, asFiles.Length - asNetFiles.Length, asNetFiles.Length)
        End If

        Return asFiles

    End Function

    '******************************************************************************
    '* Method:      GetScriptFilesForProject
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Returns an array of all *.txt files for the specified project and type.
    '*              The "project" has no meaning for anything other than strategies,
    '*              lists, colorcharts, measurements, omnipilot, custom projects (which have the same name as
    '*              the project) and global.
    '*              sProject us always blank if nScriptType does not equal
    '*              enumVBAScriptType.enuCustom
    '*
    '* Parameters: ByVal nCompileType As enuVBACompileProject
    '*             ByVal sProject As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String()
    '*
    '*
    '******************************************************************************
    Public Shared Function GetScriptFilesForProject(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String) As String()

        Dim sNativeStackTrace As String = String.Empty

        Try
            '  Gather all the project directories
            Dim asDirectories() As String
            Dim sDirectory As String
            Dim sScriptFiles() As String = {}
            Dim sSpecificScriptFiles() As String = {}
            Dim i As Integer
            Dim nNewNumScripts As Integer
            ' enuAllTemplates returns an empty array here, so callers must request each group
            ' separately.
            If nCompileType = enuVBACompileProject.enuAllTemplates Then
                '  Return nothing for enuAllTemplates
                GetScriptFilesForProject = sScriptFiles
                Exit Function
            End If

            Select Case nCompileType
                Case enuVBACompileProject.enuGlobalAndOmniPilot
                    '  Gather all global script directories
                    Return GetScriptFilesGlobal()
                Case enuVBACompileProject.enuOmniPilotOnly
                    '  Gather omnipilot scripts
                    Return GetScriptFilesForSpecificType(enumVBAScriptType.enuOmniPilot, True)
                Case enuVBACompileProject.enuListTemplates
                    '  Gather all the project directories
                    If IO.Directory.Exists(AppPath() & VBA_DIRECTORY & VBA_LISTS) Then
                        asDirectories = System.IO.Directory.GetDirectories(AppPath() & VBA_DIRECTORY & VBA_LISTS)

                        '  Add scripts in subdirectories to self
                        For i = 0 To asDirectories.Length - 1
                            sSpecificScriptFiles = GetScriptFilesForProject(enuVBACompileProject.enuListTemplate, System.IO.Path.GetFileNameWithoutExtension(asDirectories(i)))

                            ReDim Preserve sScriptFiles(sScriptFiles.Length + sSpecificScriptFiles.Length - 1)
                            Array.Copy(sSpecificScriptFiles, 0, sScriptFiles, sScriptFiles.Length - sSpecificScriptFiles.Length, sSpecificScriptFiles.Length)
                        Next i
                    End If

                Case enuVBACompileProject.enuListTemplate
                    sDirectory = AppPath() & VBA_DIRECTORY & VBA_LISTS & "\" & sProject
                    ' A project whose folder is missing gets the empty array.
                    If IO.Directory.Exists(sDirectory) Then
                        GetScriptFilesForProject = GetScriptFiles(sDirectory, False)
                        Exit Function
                    End If
                Case enuVBACompileProject.enuColorChartsTempl
                    sDirectory = AppPath() & VBA_DIRECTORY & VBA_COLORCHARTS & "\" & sProject
                    If IO.Directory.Exists(sDirectory) Then
                        GetScriptFilesForProject = GetScriptFiles(sDirectory, False)
                        Exit Function
                    End If
                Case enuVBACompileProject.TradePlansTemplates
                    sDirectory = AppPath() & VBA_DIRECTORY & VBA_TRADEPLANS & "\" & sProject
                    If IO.Directory.Exists(sDirectory) Then
                        GetScriptFilesForProject = GetScriptFiles(sDirectory, False)
                        Exit Function
                    End If
                Case enuVBACompileProject.SetupsTemplates
                    sDirectory = AppPath() & VBA_DIRECTORY & VBA_SETUPS & "\" & sProject
                    If IO.Directory.Exists(sDirectory) Then
                        GetScriptFilesForProject = GetScriptFiles(sDirectory, False)
                        Exit Function
                    End If
                Case enuVBACompileProject.enuOptionsTargets
                    sDirectory = AppPath() & VBA_DIRECTORY & VBA_OPTIONTARGETS
                    If IO.Directory.Exists(sDirectory) Then
                        GetScriptFilesForProject = GetScriptFiles(sDirectory, False)
                        Exit Function
                    End If
                Case enuVBACompileProject.TradeScopesTemplates
                    sDirectory = AppPath() & VBA_DIRECTORY & VBA_TRADESCOPES & "\" & sProject
                    If IO.Directory.Exists(sDirectory & "\Boolean") Then
                        sScriptFiles = GetScriptFiles(sDirectory & "\Boolean", False)
                    End If
                    If IO.Directory.Exists(sDirectory & "\Float") Then
                        sSpecificScriptFiles = GetScriptFiles(sDirectory & "\Float", False)
                    End If
                    ' Boolean scripts come first, then Float. A missing folder contributes
                    ' nothing.
                    nNewNumScripts = sScriptFiles.Length
                    ReDim Preserve sScriptFiles(sScriptFiles.Length + sSpecificScriptFiles.Length - 1)
                    Array.Copy(sSpecificScriptFiles, 0, sScriptFiles, nNewNumScripts, sSpecificScriptFiles.Length)

                Case enuVBACompileProject.enuCustomProject
                    sDirectory = AppPath() & VBA_DIRECTORY & "\" & sProject
                    If IO.Directory.Exists(sDirectory) Then
                        ' Custom projects include .vb files; every other project kind takes only
                        ' .txt files.
                        GetScriptFilesForProject = GetScriptFiles(sDirectory, True)
                        Exit Function
                    End If

                Case enuVBACompileProject.enuStrategyTemplates
                    '  Gather all the strategy directories
                    If IO.Directory.Exists(AppPath() & VBA_DIRECTORY & VBA_STRATEGIES) Then
                        asDirectories = System.IO.Directory.GetDirectories(AppPath() & VBA_DIRECTORY & VBA_STRATEGIES)

                        '  Add scripts in subdirectories to self
                        For i = 0 To asDirectories.Length - 1
                            sSpecificScriptFiles = GetScriptFilesForProject(enuVBACompileProject.enuStrategyTemplate, System.IO.Path.GetFileNameWithoutExtension(asDirectories(i)))

                            ReDim Preserve sScriptFiles(sScriptFiles.Length + sSpecificScriptFiles.Length - 1)
                            Array.Copy(sSpecificScriptFiles, 0, sScriptFiles, sScriptFiles.Length - sSpecificScriptFiles.Length, sSpecificScriptFiles.Length)
                        Next i
                    End If

                Case enuVBACompileProject.enuStrategyTemplate
                    '  Compile all strategy scripts
                    sDirectory = AppPath() & VBA_DIRECTORY & VBA_STRATEGIES & "\" & sProject
                    If IO.Directory.Exists(sDirectory & "\Boolean") Then
                        sScriptFiles = GetScriptFiles(sDirectory & "\Boolean", False)
                    End If
                    If IO.Directory.Exists(sDirectory & "\Float") Then
                        sSpecificScriptFiles = GetScriptFiles(sDirectory & "\Float", False)
                    End If
                    ' The Float scripts are copied after the Boolean ones. nNewNumScripts keeps
                    ' the Boolean count, because Length changes with the ReDim.
                    nNewNumScripts = sScriptFiles.Length
                    ReDim Preserve sScriptFiles(sScriptFiles.Length + sSpecificScriptFiles.Length - 1)
                    Array.Copy(sSpecificScriptFiles, 0, sScriptFiles, nNewNumScripts, sSpecificScriptFiles.Length)

                    Return sScriptFiles

                Case enuVBACompileProject.enuAllTemplates, enuVBACompileProject.enuNone
                    Return sScriptFiles
                Case Else
                    Return sScriptFiles
            End Select

            Return sScriptFiles
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try

    End Function
    '******************************************************************************
    '* Method:      IsGlobalDirectory
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Return if directory is a global directory
    '*
    '* Parameters: ByVal sDirectory As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Friend Shared Function IsGlobalDirectory(ByVal sDirectory As String) As Boolean
        Dim sRoot As String
        Dim nScriptType As enumVBAScriptType

        sRoot = AppPath() & VBA_DIRECTORY
        ' A directory counts as global only when it equals a type folder built with an empty
        ' project name. When nothing matches, the function falls off the end and returns False.
        For nScriptType = enumVBAScriptType.enuIndicators To enumVBAScriptType.enuTradeScopeBool
            If SamePath(sDirectory, sRoot & GetScriptDirectory(nScriptType, "")) Then
                Return True
            End If
        Next
    End Function

    '******************************************************************************
    '* Method:      IsReservedDirectory
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Return if directory is a reserved directory
    '*
    '* Parameters: ByVal sDirectory As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Private Shared Function IsReservedDirectory(ByVal sDirectory As String) As Boolean
        Dim sPrefix As String
        Dim nScriptType As enumVBAScriptType

        '  Is directory a global directory
        sPrefix = AppPath() & VBA_DIRECTORY
        ' The type loop catches only folders whose type path, built with an empty project, is a
        ' plain folder. With an empty project, Strategies gives "\Strategies\\Float" and Lists
        ' gives "\Lists\", and neither equals a real folder path. That is why Temp, Strategies and
        ' Lists are checked separately below.
        For nScriptType = enumVBAScriptType.enuIndicators To enumVBAScriptType.enuTradeScopeBool
            If SamePath(sDirectory, sPrefix & GetScriptDirectory(nScriptType, "")) Then Return True
        Next
        '  Is directory the temp directory
        If SamePath(sDirectory, AppPath() & VBA_DIRECTORY & VBA_TEMPDIRECTORY) Then Return True
        '  Starts with strategy or list directory
        If SamePath(sDirectory, sPrefix & VBA_STRATEGIES) Then Return True
        If SamePath(sDirectory, sPrefix & VBA_LISTS) Then Return True
        '   Returns True if the script is in a reserved directory.
        Return False
    End Function

    '******************************************************************************
    '* Method:      DeleteAllVBAFiles
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Deletes all dlls, pdbs and text files in the specified directory
    '*
    '* Parameters: ByVal sPath As String - path from which to delete files
    '*             ByVal sFilter As String
    '*             ByVal bDeletteStatsFile As Boolean
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Nothing
    '*
    '*
    '******************************************************************************
    Public Shared Sub DeleteAllVBAFiles(ByVal sPath As String, ByVal sFilter As String, ByVal bDeletteStatsFile As Boolean)

        Dim sNativeStackTrace As String = String.Empty

        Try
            DeleteAllVBAFiles(sPath, sFilter, bDeletteStatsFile, Nothing)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' With colVBCompilers set to Nothing, DLLs and PDBs are deleted without the in-use check.
    ''' </summary>
    Public Shared Sub DeleteAllVBAFiles(ByVal sPath As String, ByVal sFilter As String, ByVal bDeletteStatsFile As Boolean, ByVal colVBCompilers As SortedList(Of String, CVBCompiler))

        Dim sNativeStackTrace As String = String.Empty

        Try
            '******************************************************************************
            '*  Delete vba obsolete stats file
            '******************************************************************************
            If bDeletteStatsFile Then
                ' Deleting the stats file makes IsOutdatedDLL treat every project as outdated.
                If IO.File.Exists(msStatsFile) Then IO.File.Delete(msStatsFile)
            End If

            '******************************************************************************
            '*  Now all compiled code is stored in the temp directory
            '******************************************************************************
            DeleteAllFilesWithExtension(sPath, sFilter, ".dll", colVBCompilers)
            DeleteAllFilesWithExtension(sPath, sFilter, ".pdb", colVBCompilers)
            ' Parsed scripts are deleted without the in-use check; only DLLs and PDBs are
            ' protected.
            DeleteAllFilesWithExtension(sPath, sFilter, VBA_EXTENSION, Nothing)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the files in sPath matching sFilter plus sExtension, skipping any DLL that a
    ''' compiler in colVBCompilers still uses.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Shared Sub DeleteAllFilesWithExtension(ByVal sPath As String, ByVal sFilter As String, ByVal sExtension As String, ByVal colVBCompilers As SortedList(Of String, CVBCompiler))
        Dim oDir As System.IO.DirectoryInfo
        Dim oFiles() As System.IO.FileInfo
        Dim nIndex As Integer
        Dim bDeleteFile As Boolean

        oDir = New System.IO.DirectoryInfo(sPath)
        oFiles = oDir.GetFiles(sFilter & sExtension)

        ' A three-letter extension in a GetFiles pattern also matches longer extensions that start
        ' with it, so the exact extension is compared again inside the loop.
        For nIndex = 0 To oFiles.Length - 1
            '******************************************************************************
            '*  Delete all files in temp directory except the one we just loaded from
            '******************************************************************************
            If StrComp(System.IO.Path.GetExtension(oFiles(nIndex).FullName), sExtension, vbTextCompare) = 0 Then
                bDeleteFile = True
                '  if aspecified dll is specified, make sure no compiler is using it
                If Not colVBCompilers Is Nothing Then
                    For Each oCompiler As CVBCompiler In colVBCompilers.Values
                        ' A file is kept when any compiler still uses it.
                        If oCompiler.DLLInUse(oFiles(nIndex).FullName) Then
                            bDeleteFile = False
                        End If
                    Next oCompiler
                End If

                ' An access-denied error is ignored so that one locked file does not stop the
                ' rest.
                Try
                    If bDeleteFile Then
                        oFiles(nIndex).Delete()
                    End If
                Catch ex As System.UnauthorizedAccessException
                End Try
            End If
        Next nIndex


    End Sub

    '******************************************************************************
    '* Method:      VBATempFileName
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Generates a unique file name of the form PREFIXn.ext in the specified path.
    '*
    '* Parameters: ByVal sPath As String
    '             ByVal sFileName As String
    '             ByVal sExtension As String
    '*            ByRef sProjectName As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Public Shared Function VBATempFileName(ByVal sPath As String, ByVal sFileName As String, _
            ByVal sExtension As String, ByRef sProjectName As String) As String


        Dim sNativeStackTrace As String = String.Empty

        Try
            ' The counter is Static, so it is shared by all projects and keeps growing for the
            ' whole session. It is never reset for a new name.
            Static anVBATempFileNumber As Integer = 1
            Dim sVBAFileName As String

            '******************************************************************************
            '*  Create a unique project name
            '******************************************************************************
            sProjectName = Replace(sFileName, " ", "")

            '  Ensure path ends with a "\"
            If Not sPath.EndsWith("\") Then sPath = sPath & "\"

            ' Probes until it finds a free name. For example, root "tmpVBAApp_MyProj" with the
            ' counter at 3 gives "tmpVBAApp_MyProj3.dll" if that file does not exist. Each
            ' existing file advances the counter by one.
            Do
                '******************************************************************************
                '*  Get a unique file name
                '******************************************************************************
                sVBAFileName = sProjectName & anVBATempFileNumber.ToString & sExtension
                anVBATempFileNumber = anVBATempFileNumber + 1
            Loop Until Not IO.File.Exists(sPath & sVBAFileName)

            '******************************************************************************
            '*  Return the results
            '******************************************************************************

            VBATempFileName = sPath & sVBAFileName

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)

        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      VBATempFileNameRoot
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Given a VBA filename - generates the filename root that will be used
    '*              to make VBA temp file names unique
    '*
    '* Parameters: ByVal sFileName As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Private Shared Function VBATempFileNameRoot(ByVal sFileName As String) As String

        ' Must strip spaces exactly as VBATempFileName does, or DeleteFilesExcept would not find
        ' the project's files.
        VBATempFileNameRoot = Replace(sFileName, " ", "")

    End Function

    ''' <summary>
    '''Translates a single script by calling the appropriate ParseScript method, after
    '''determining which script type.
    ''' </summary>
    ''' <param name="sScript"></param>
    ''' <param name="sPath"></param>
    ''' <param name="sCode"></param>
    ''' <param name="bLinkToCustom"></param>
    ''' <param name="sError"></param>
    ''' <param name="colLineNumbers"></param>
    ''' <param name="delGetRealName">Delegate translating function
    ''' names into their compiled form.</param>
    ''' <param name="delArgType">Delegate returning generic type information
    ''' for a specified argument of specified function.</param>
    ''' <param name="delVBAArgType">Delegate returning VBA specific type
    ''' information for a specified argument of specified function.</param>
    ''' <param name="delIsNETConstant">Delegate determining if a given token is
    ''' treated as a constant by .Net or not.</param>
    ''' <param name="delIsNETKeyword">Delegate determining if a given token is
    ''' treated as a keyword by .Net or not.</param>
    ''' <param name="delIsOmniLanguageKeyword">Delegate determining if a given token is
    ''' a keyword of OmniLanguage. Such keywords are typically translated to .Net equivalents
    ''' using GetRealName</param>
    ''' <returns>True if translated successfully</returns>
    Friend Shared Function ParseScript(ByVal sScript As String, ByVal sPath As String, ByRef sCode As String, ByVal bLinkToCustom As Boolean, ByRef sError As String, ByRef colLineNumbers As SortedList(Of Integer, Integer), ByVal delGetRealName As VTVBAParser80.CParser.DelegateTranslateFunctionName, ByVal delArgType As VTVBAParser80.CParser.DelegateGetArgType, ByVal delVBAArgType As VTVBAParser80.CParser.DelegateGetArgType, ByVal delIsNETConstant As VTVBAParser80.CParser.DelegateIsNETConstant, ByVal delIsNETKeyword As VTVBAParser80.CParser.DelegateIsKeyWord, ByVal delIsOmniLanguageKeyword As VTVBAParser80.CParser.DelegateIsKeyWord) As Boolean

        '******************************************************************************
        '*  Declarations
        '******************************************************************************
        Dim oParser As New VTVBAParser80.CParser
        Dim oParseStatus As New VTVBAParser80.CParseStatus
        Dim sEndMember As String
        Dim sStartMember As String
        Dim sScriptFunctionName As String
        Dim sProcDeclaration As String
        Dim sParamID As String
        Dim sPlotFlag As String
        Dim oReturnType As Type
        Dim nScriptType As enumVBAScriptType
        Dim bLinkToGEL As Boolean

        '******************************************************************************
        '*  Pass through #NATIVE scripts
        '******************************************************************************
        sProcDeclaration = ""
        sParamID = ""
        sPlotFlag = ""
        sError = ""
        colLineNumbers = New SortedList(Of Integer, Integer)

        ' A script with a '#NATIVE line at any line start is passed on untranslated. Its line map
        ' stays empty, so its runtime lines are reported as they are.
        If Regex.IsMatch(sScript, "^\s*'#NATIVE", RegexOptions.IgnoreCase Or RegexOptions.Multiline) Then
            sCode = sScript
            Return True
        End If

        sCode = ""

        '******************************************************************************
        '*  Get script type
        '******************************************************************************
        sScriptFunctionName = System.IO.Path.GetFileNameWithoutExtension(sPath)
        nScriptType = DetermineScriptType(sPath)
        ' Technical formulas, named formulas and measurements are parsed with bLinkToGEL set to
        ' False.
        bLinkToGEL = nScriptType <> enumVBAScriptType.enuTechnicalFormula And nScriptType <> enumVBAScriptType.enuNamedFormula And nScriptType <> enumVBAScriptType.enuMeasurements
        '******************************************************************************
        '*  Get proc info
        '******************************************************************************
        If Not GetProcInfo(nScriptType, sPath, sScriptFunctionName, sProcDeclaration, sParamID, oReturnType, sError, sPlotFlag) Then Return False

        '******************************************************************************
        ' Determine the starting and ending step of records
        '******************************************************************************
        If nScriptType = enumVBAScriptType.enuStops Then
            ' These are expressions inserted into the generated loop as text, not numbers. They
            ' set the first and last record the script processes.
            sStartMember = "Signal.EntryRecord - 1"
            sEndMember = "Signal.ExitRecord + 1 - 1"
        ElseIf nScriptType = enumVBAScriptType.enuSetups OrElse nScriptType = enumVBAScriptType.enuTechnicalFormula Then
            sStartMember = "StartRec"
            sEndMember = "EndRec"
        Else
            sStartMember = "0"
            sEndMember = "NumRec-1"
        End If

        '******************************************************************************
        '  Parse the script
        '******************************************************************************
        Try
            ' The module is named "_mod" plus the file name, and GetVBAArgType searches for that
            ' same name. The plot flag is on only when GetProcInfo returned one, which technical
            ' formulas and measurements never do.
            sCode = VTVBAParser80.CParser.Parse(MODULEPREFIX & sScriptFunctionName, sPath, sScript, sStartMember, sEndMember, bLinkToCustom, sProcDeclaration, sScriptFunctionName, sParamID, sPlotFlag, bLinkToGEL, oReturnType, sPlotFlag.Length > 0, oParseStatus, colLineNumbers, delGetRealName, delArgType, delVBAArgType, delIsNETConstant, delIsNETKeyword, delIsOmniLanguageKeyword)
        Catch ex As Exception
            Log("CParser.Parse (" & sScriptFunctionName & "): " & ex.Message)
            Log("=== Script parsed:" & vbCrLf & sScript & vbCrLf & "=== end script")

            ' A parser exception is logged together with the full script text and returned as a
            ' parse error instead of being rethrown, so one bad script does not stop the other
            ' files.
            LogError(New ApplicationException("Parsing errors: " & sScriptFunctionName, ex), Err.Number, Err.Description, True)
            sError = sError & TL("Internal compiler error: " & ex.Message) & vbCrLf
            Return False
        End Try

        '******************************************************************************
        '*  Pass back errors
        '******************************************************************************

        If Not oParseStatus.bOK Then
            ' Parser errors replace anything GetProcInfo wrote into sError.
            sError = oParseStatus.sErrorMsg
            Return False
        End If

        '******************************************************************************
        '*  Return success
        '******************************************************************************
        Return True
    End Function

    '******************************************************************************
    '* Method:      GetProcInfo
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Return proc info   for the specified script
    '*
    '* Parameters: ByVal nScriptType As enumVBAScriptType
    '*             ByVal sPath As String
    '*             ByVal sFileName As String
    '*             ByRef sProcDeclaration As String
    '*             ByRef sParamID As String
    '*             ByRef oReturnType As Type
    '*             ByRef sError As String
    '*             ByRef sPlotFlag As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Public Shared Function GetProcInfo(ByVal nScriptType As enumVBAScriptType, _
                                ByVal sPath As String, _
                                ByVal sFileName As String, _
                                ByRef sProcDeclaration As String, _
                                ByRef sParamID As String, _
                                ByRef oReturnType As Type, _
                                ByRef sError As String, _
                                ByRef sPlotFlag As String) As Boolean
        '******************************************************************************
        '*  Get function declaration and return address
        '******************************************************************************
        Dim sNativeStackTrace As String = String.Empty
        Try
            Select Case nScriptType
                Case enumVBAScriptType.enuIndicators
                    CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuStops
                    CVBAStop.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuSystems
                    CVBASystem.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuStrategyBool, enumVBAScriptType.enuFilters
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuStrategyFloat
                    CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuColorCharts
                    ' Color charts, trade plans, setups and boolean trade scopes all use the
                    ' boolean function signature.
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuTradePlans
                    'We need the proper signature for the parsing though we may not compile the header.
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuSetups
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuOptionsTargets
                    CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuTradeScopeFloat
                    CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuTradeScopeBool
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuTechnicalFormula
                    CVBATechnicalFormula.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType)

                Case enumVBAScriptType.enuMeasurements
                    CVBAMeasurement.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType)

                ' The declaration is produced by text replacement. For example, the file name
                ' "Trend" gives "Public Overloads Function Trend() As Boolean()".
                Case enumVBAScriptType.enuNamedFormula
                    '  fake interface for prepare
                    sProcDeclaration = "Public Overloads Function _NamedFormula() As Boolean()".Replace("_NamedFormula", sFileName)
                    sParamID = ""
                    oReturnType = GetType(Boolean())

                Case enumVBAScriptType.enuNone
                    sError = "Line 1, " & TL("Script type needs to be defined (e.g. #Indicator, #System, etc).") & vbCrLf
                    Return False

                Case enumVBAScriptType.enuOmniPilot
                    sError = "Line 1, " & TL("ParseScript: Script Type not implemented! (OmniPilot)") & vbCrLf
                    Return False

                Case Else
                    sError = "Line 1, " & TL("ParseScript: Script Type not implemented!") & vbCrLf
                    Return False
            End Select

            Return True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      SaveScript
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Save the script
    '*
    '* Parameters: ByVal nType As enumVBAScriptType
    '*             ByVal sProject As String
    '*             ByVal sFileName As String
    '*             ByVal sScript As String
    '*             ByVal bOverwrite As Boolean
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: String
    '*
    '*
    '******************************************************************************
    Public Shared Function SaveScript(ByVal nType As enumVBAScriptType, ByVal sProject As String, ByVal sFileName As String, ByVal sScript As String, ByVal bOverwrite As Boolean) As String

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim sFullPath As String

            ' The extension check looks anywhere in the name and is case-sensitive. For example,
            ' "x.TXT" gets ".txt" appended.
            If sFileName.IndexOf(VBA_EXTENSION) = -1 AndAlso sFileName.IndexOf(VBNET_EXTENSION) = -1 Then sFileName = sFileName + VBA_EXTENSION

            sFullPath = AppPath() & VBA_DIRECTORY & GetScriptDirectory(nType, sProject) & "\"

            If Not IO.Directory.Exists(sFullPath) Then
                IO.Directory.CreateDirectory(sFullPath)
            End If

            sFullPath = sFullPath & sFileName
            ' Missing folders were created above. With bOverwrite set to False, an existing script
            ' is left untouched.
            If bOverwrite Then
                CFile.Save(sFullPath, sScript)
            Else
                If Not IO.File.Exists(sFullPath) Then
                    CFile.Save(sFullPath, sScript)
                End If
            End If

            ' Returns the path even when an existing file was left untouched.
            SaveScript = sFullPath

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      DeleteScript
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Delete script with the specified name, script type and project.  Will also
    '*              remove parsed file if type is a custom project
    '*
    '* Parameters: ByVal sFileName As String
    '*             ByVal nType As enumVBAScriptType
    '*             ByVal sProject As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Public Shared Function DeleteScript(ByVal sFileName As String, ByVal nType As enumVBAScriptType, ByVal sProject As String) As Boolean
        Dim sNativeStackTrace As String = String.Empty
        Try
            Dim sFullPath As String
            Dim sParsedPath As String

            '******************************************************************************
            '*  Basic checks - filename must exist and contain an extension
            '******************************************************************************

            If sFileName Is Nothing OrElse sFileName.Trim.Length = 0 Then Return False
            ' A name without an extension gets ".txt".
            If System.IO.Path.GetExtension(sFileName).Length = 0 Then sFileName = sFileName + VBA_EXTENSION

            '******************************************************************************
            '*  Path to read text
            '******************************************************************************

            sFullPath = AppPath() & VBA_DIRECTORY & GetScriptDirectory(nType, sProject) & "\" & sFileName
            ' The parsed copy's path comes from GetRightParsedFilePath.
            sParsedPath = GetRightParsedFilePath(sFullPath)

            '******************************************************************************
            '*  Delete if the file exists
            '******************************************************************************

            If IO.File.Exists(sFullPath) Then
                Try
                    IO.File.Delete(sFullPath)
                    If IO.File.Exists(sParsedPath) Then
                        IO.File.Delete(sParsedPath)
                    End If
                    ' Returns True only when the script itself was deleted. If removing the parsed
                    ' copy fails, False is returned although the script is already gone.
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End If

            Return False

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)

        Finally
        End Try
    End Function

    '******************************************************************************
    '* Method:      DeleteProjectScripts
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Delete all scripts for the specified project
    '*
    '* Parameters: ByVal nCompileType As enuVBACompileProject
    '*             ByVal sProject As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Nothing
    '*
    '*
    '******************************************************************************
    Public Shared Sub DeleteProjectScripts(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String)

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim asScripts() As String
            Dim asToks() As String
            Dim nScript As Integer

            asScripts = GetScriptFilesForProject(nCompileType, sProject)
            For nScript = 0 To asScripts.Length - 1
                asToks = Split(asScripts(nScript).Replace("/"c, "\"c), "\")
                ' Only files whose names start with the project name between single or double
                ' underscores are deleted, ignoring case. For example, for project "Abc",
                ' "_ABC_x.txt" and "__abc__y.txt" are deleted and "x.txt" stays.
                If asToks(asToks.Length - 1).ToUpper.StartsWith("__" & sProject.ToUpper() & "__") OrElse asToks(asToks.Length - 1).ToUpper.StartsWith("_" & sProject.ToUpper() & "_") Then
                    DeleteScriptWithFullPath(asScripts(nScript))
                End If
            Next nScript

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Sub

    '******************************************************************************
    '* Method:      DeleteScriptWithFullPath
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Delete script with the specified full path.  Will also
    '*              remove parsed file if type is a custom project
    '*
    '* Parameters: ByVal sPath As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Boolean
    '*
    '*
    '******************************************************************************
    Public Shared Function DeleteScriptWithFullPath(ByVal sPath As String) As Boolean

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim sParsedPath As String
            Dim sFullPath As String

            '******************************************************************************
            '*  Basic checks - filename must exist and contain an extension
            '******************************************************************************

            If sPath Is Nothing OrElse sPath.Trim.Length = 0 Then Return False

            '******************************************************************************
            '*  Path to read text
            '******************************************************************************
            sFullPath = sPath

            ' Same rules as DeleteScript, but the caller supplies the full path.
            sParsedPath = GetRightParsedFilePath(sPath)
            '******************************************************************************
            '*  Delete if the file exists
            '******************************************************************************

            If IO.File.Exists(sFullPath) Then
                Try
                    IO.File.Delete(sFullPath)
                    If IO.File.Exists(sParsedPath) Then
                        IO.File.Delete(sParsedPath)
                    End If
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End If

            Return False

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)

        Finally
        End Try
    End Function
    Private Shared Function GetRightParsedFilePath(ByVal sFullPath As String) As String
        Dim sParsedPath As String
        Dim sFileName As String
        Dim nName As Integer
        Dim nPath As Integer


        ' This maps a script path to its parsed copy by replacing everything between "\VBA" and
        ' the file name with "\Temp". For "C:\App\VBA\Indicators\Trend.txt", nName is 21 and nPath
        ' is 6, so the middle part is "\Indicators" and the result is "C:\App\VBA\Temp\Trend.txt".
        ' A nested path such as "...\VBA\Strategies\P\Float\x.txt" also collapses to
        ' "...\VBA\Temp\x.txt". The path must contain "\VBA\".
        nName = sFullPath.LastIndexOfAny(New Char() {"\"c, "/"c})
        nPath = InStr(sFullPath.Replace("/"c, "\"c), VBA_DIRECTORY & "\", CompareMethod.Text) - 1

        sFileName = sFullPath.Substring(nPath + VBA_DIRECTORY.Length, nName - nPath - VBA_DIRECTORY.Length)
        sParsedPath = sFullPath.Replace(sFileName, VBA_TEMPDIRECTORY)

        Return sParsedPath

    End Function

    '******************************************************************************
    '* Method:      DeleteFailedScripts
    '* ClassName:   CIDE
    '* Date:        4/22/2008
    '*
    '* Description: Delete scripts the Build process failed on.
    '*
    '* Parameters: ByVal aoErrMsg() As VBAErrorMsg
    '*             ByVal nType As enumVBAScriptType
    '*             ByVal sProject As String
    '*
    '* Modifications:
    '* Date        Initials    Description
    '*
    '* Returns: Nothing
    '*
    '*
    '******************************************************************************
    Public Shared Sub DeleteFailedScripts(ByVal aoErrMsg() As VBAErrorMsg, _
            ByVal nType As enumVBAScriptType, _
            ByVal sProject As String)

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim nScript As Integer

            If aoErrMsg Is Nothing Then Exit Sub
            ' Each sName is treated as a file name inside the type's folder for sProject.
            For nScript = 0 To aoErrMsg.Length - 1
                '  Delete script & project script
                DeleteScript(aoErrMsg(nScript).sName, nType, sProject)
            Next nScript

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Removes older numbered builds of one project from sPath and keeps the build named in
    ''' sExceptRoot.
    ''' </summary>
    Private Sub DeleteFilesExcept(ByVal sPath As String, ByVal sRoot As String, ByVal sExceptRoot As String)
        Dim asFiles() As String
        Dim i As Integer
        Dim sCurrentRoot As String
        ' Only the name before the extension is compared. For example, root "tmpVBAApp_Global"
        ' with kept file "tmpVBAApp_Global4.dll" deletes "tmpVBAApp_Global2.dll" and
        ' "tmpVBAApp_Global2.pdb" and keeps "tmpVBAApp_Global4.pdb".
        asFiles = System.IO.Directory.GetFiles(sPath, sRoot & "*.*", System.IO.SearchOption.TopDirectoryOnly)

        sExceptRoot = System.IO.Path.GetFileNameWithoutExtension(sExceptRoot)
        For i = 0 To asFiles.Length - 1
            sCurrentRoot = System.IO.Path.GetFileNameWithoutExtension(asFiles(i))
            If String.Compare(sCurrentRoot, sExceptRoot, True) <> 0 Then
                ' Only names whose remainder after the root is numeric, meaning other numbered
                ' builds, are deleted. A failed delete is logged and skipped.
                If sRoot.Length < sCurrentRoot.Length AndAlso IsNumeric(sCurrentRoot.Substring(sRoot.Length)) Then
                    Try
                        System.IO.File.Delete(asFiles(i))
                    Catch ex As System.Exception
                        Log("Failed to delete {0}: {1}.", asFiles(i), ex.ToString)
                    End Try
                End If
            End If
        Next i
    End Sub


    ''' <summary>
    ''' Checks a proposed script name against the file name, identifier and keyword rules. It shows
    ''' a message box for the first rule broken and returns False.
    ''' </summary>
    Public Shared Function SafeVBAName(ByVal sName As String) As Boolean
        '******************************************************************************
        '*  NOT SDK
        '******************************************************************************

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim sSafeName As String
            Dim sClassName As String
            Dim oType As System.Type


            '******************************************************************************
            '*  Filename can't include reserved characters
            '******************************************************************************
            sSafeName = FileNameFixup(sName)
            If sSafeName <> sName Then
                MsgBox(TL("'%1' is an invalid filename! Filenames cannot include the characters \/:?*""<>|", sName), MsgBoxStyle.Exclamation, TL("Invalid filename"))
                Return False
            End If

            '******************************************************************************
            '*  Name must be a valid .Net name - no leading digits, no +-#*
            '******************************************************************************
            sClassName = ScriptNameFix(sSafeName)
            ' ScriptNameFix doubles underscores and prefixes a leading digit. Any name containing
            ' "_" or starting with a digit therefore differs from its fixed form and is rejected
            ' here; for example, "My_Ind" becomes "My__Ind".
            If sSafeName <> sClassName Then
                MsgBox(TL("'%1' is an invalid VB.Net name!\nVB.Net names can only contain letters, and numbers, and must start with a letter.", sName), MsgBoxStyle.Exclamation, TL("Invalid VB.Net name"))
                Return False
            End If

            '******************************************************************************
            '*  Name can't be a reserved .Net name
            '******************************************************************************
            If Editor.TextEditorControl.IsValidDotNetKeyWord(sClassName) Then
                MsgBox(TL("'%1' is a reserved .Net keyword.", sName), MsgBoxStyle.Exclamation, TL("Invalid file name"))
                Return False
            End If
            ' goIDE must be set, because these checks go through the current instance.
            If goIDE.IsNETConstant(sClassName, oType) Then
                MsgBox(TL("'%1' is a reserved .Net keyword.", sName), MsgBoxStyle.Exclamation, TL("Invalid file name"))
                Return False
            End If

            '******************************************************************************
            '*  Name can't be a reserved OmniLanguage method
            '******************************************************************************
            If goIDE.IsOmniLanguageKeyword(sClassName) Then
                MsgBox(TL("'%1' is a reserved keyword in OmniLanguage.", sName), MsgBoxStyle.Exclamation, TL("Invalid file name"))
                Return False
            End If
            If IsDalrizaKeyword(sClassName) Then
                MsgBox(TL("'%1' is a reserved keyword in OmniLanguage.", sName), MsgBoxStyle.Exclamation, TL("Invalid file name"))
                Return False
            End If

            '******************************************************************************
            '*  Name can't start with a number
            '******************************************************************************
            If InStr("0123456789", sSafeName.Substring(0, 1), vbTextCompare) > 0 Then
                MsgBox(TL("'%1' is an invalid function name! Function names cannot start with a number.", sName), MsgBoxStyle.Exclamation, TL("Invalid function name"))
                Return False
            End If

            Return True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        Finally
        End Try
    End Function

#Region " Name Parsing Functions "
    ' Parse a string into a Long
    Private Shared Function ParseLong(ByVal sValue As String) As Long
        ' AllowThousands accepts the current culture's group separators. Malformed text throws
        ' FormatException, which reaches the caller.
        Return Long.Parse(sValue, Globalization.NumberStyles.Integer Or Globalization.NumberStyles.AllowThousands)
    End Function

    ' Parse a string into an Integer
    Private Shared Function ParseInteger(ByVal sValue As String) As Integer
        ' NumberStyles.Integer allows a leading sign, so negative hash values read back correctly.
        Return Integer.Parse(sValue, Globalization.NumberStyles.Integer Or Globalization.NumberStyles.AllowThousands)
    End Function
#End Region ' Name Parsing functions


End Class
