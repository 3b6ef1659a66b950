' Sends VBA script notifications (deletion, change and the final change call) first to the moVote
' and moRanking blocks and then to each strategy held in mcolStrategies, saving settings that the
' notification made dirty. It also upgrades unversioned settings files by stamping a version after
' a small conversion. It also deletes a strategy's script files whose names start with a given
' root. Finally, it prompts for a new strategy name and checks that name before building its .ots
' path. The three notification handlers use the same path-guard, snapshot, forward and save
' sequence.
Option Strict Off
Option Explicit On

Imports VTDataStoreAPI80.CDBBrowserAddIn
Imports VTDataStoreAPI80
Imports VTBase80.modTraceUtils
Imports VTUtility80
Imports VTBase80
Imports VTVBA80
Imports System.IO
Imports System.Collections.Generic
Imports System.Data.OleDb

Partial Public Class CStrategyManager
    Inherits VTBase80.CStrategyBlockBase
    Implements IStrategyManager

    ''' <summary>
    ''' Added and removed handlers receive the strategy name as a string, while the best-strategy
    ''' handler takes no arguments.
    ''' </summary>
    Public Delegate Sub StrategyAddedEventHandler(ByVal sStrategy As String)

    Public Delegate Sub StrategyRemovedEventHandler(ByVal sStrategy As String)

    Public Delegate Sub BestStrategyChangedEventHandler()

    ''' <summary>
    ''' Pairs one strategy block with its signals object so the two can be kept together as one
    ''' value.
    ''' </summary>
    Private Structure TypeStrategyRun
        Dim moStrategy As CStrategyBlockBase 'strategy object
        Dim moSignals As CVotingSignalsBase 'signals object
    End Structure

    'the ranker block

    'the vote counter block

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As VTBase80.enumNotifyPriority
        Get
            Const sPROC_NAME As String = "VBAScriptNotifyPriority()"
            Const sHR_MSG As String = ""
            Const sHR_TITLE As String = ""

            Dim sNATIVEEXCEPTION_INFO As String = String.Empty

            ' The getter only returns a constant; if an exception passes the native-exception
            ' filter it is logged, not rethrown, and the property then yields the enum's default
            ' value.
            Try

                Return VTBase80.enumNotifyPriority.SCRIPT_NotifyBeforeCollections 'before collections are notified, because the ranker updates system probabilities

            Catch Exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNATIVEEXCEPTION_INFO)
                modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNATIVEEXCEPTION_INFO, False)
            Finally

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Respond to modifications of Visual Basic for Applications scripts used by this block.
    ''' </summary>
    ''' <param name="nType">The type of script.</param>
    ''' <param name="sProgID">The ProgID of the script.</param>
    ''' <remarks>Implements the script change notification mechanism (currently used only for conditions).</remarks>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As VTBase80.enumVBAScriptType, ByVal sProgID As String)
        Const sPROC_NAME As String = "VBAScriptDeleted()"
        Const sHR_MSG As String = ""
        Const sHR_TITLE As String = ""

        Dim sNATIVEEXCEPTION_INFO As String = String.Empty

        Try
            ' Without a profile path the manager has nowhere to save its own settings, so the
            ' notification is not passed on at all, not even to the strategies.
            If msProfilePath = Nothing OrElse msProfilePath.Length = 0 Then
                Exit Sub
            End If

            ' The dirty flag is taken before the sub-blocks are told, so the manager saves only
            ' when this notification made it dirty: false before and true after saves, while an
            ' already-dirty manager is not saved here.
            Dim bWasDirty As Boolean = Dirty

            moVote.VBAScriptDeleted(nType, sProgID)

            moRanking.VBAScriptDeleted(nType, sProgID)

            If Not bWasDirty And Dirty Then
                SaveSettings(msProfilePath, False)
            End If

            ' mcolStrategies is keyed by each strategy's settings path, and that key is used as
            ' the save location. Unlike the manager, a strategy is saved whenever it is dirty
            ' afterwards, even if it was dirty already.
            For nStraIndex As Integer = 0 To mcolStrategies.Count - 1
                Dim oStrategy As CStrategyBlockBase = DirectCast(mcolStrategies.GetByIndex(nStraIndex), CStrategyBlockBase)

                oStrategy.VBAScriptDeleted(nType, sProgID)

                If oStrategy.Dirty Then
                    Dim sPath As String = CStr(mcolStrategies.GetKey(nStraIndex))
                    oStrategy.SaveSettings(sPath, False)
                End If
            Next
        Catch Exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNATIVEEXCEPTION_INFO)
            modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNATIVEEXCEPTION_INFO, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Respond to modifications of Visual Basic for Applications scripts used by this block.
    ''' </summary>
    ''' <remarks>Implements the script change notification mechanism (currently used only for conditions).</remarks>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As VTBase80.enumVBAScriptType, ByRef asProgID() As String)
        Const sPROC_NAME As String = "VBAScriptChanged()"
        Const sHR_MSG As String = ""
        Const sHR_TITLE As String = ""

        Dim sNATIVEEXCEPTION_INFO As String = String.Empty

        Try
            If msProfilePath = Nothing OrElse msProfilePath.Length = 0 Then
                Exit Sub
            End If

            ' Uses the same snapshot-then-compare rule as for deletion. The type and ProgID arrays
            ' are passed on ByRef unchanged to the vote block, the ranking block and each strategy
            ' in turn.
            Dim bWasDirty As Boolean = Dirty

            moVote.VBAScriptChanged(anType, asProgID)

            moRanking.VBAScriptChanged(anType, asProgID)

            If Not bWasDirty And Dirty Then
                SaveSettings(msProfilePath, False)
            End If

            For nStraIndex As Integer = 0 To mcolStrategies.Count - 1
                Dim oStrategy As CStrategyBlockBase = DirectCast(mcolStrategies.GetByIndex(nStraIndex), CStrategyBlockBase)

                oStrategy.VBAScriptChanged(anType, asProgID)

                If oStrategy.Dirty Then
                    Dim sPath As String = CStr(mcolStrategies.GetKey(nStraIndex))
                    oStrategy.SaveSettings(sPath, False)
                End If
            Next
        Catch Exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNATIVEEXCEPTION_INFO)
            modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNATIVEEXCEPTION_INFO, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Respond to modifications of Visual Basic for Applications scripts used by this block.
    ''' </summary>
    ''' <remarks>Implements the script change notification mechanism (currently used only for conditions).</remarks>
    Public Overrides Sub VBAScriptChangedFinalCall()
        Const sPROC_NAME As String = "VBAScriptChangedFinalCall()"
        Const sHR_MSG As String = ""
        Const sHR_TITLE As String = ""

        Dim sNATIVEEXCEPTION_INFO As String = String.Empty

        Try
            If msProfilePath = Nothing OrElse msProfilePath.Length = 0 Then
                Exit Sub
            End If

            ' The final call keeps the same order, vote block, then ranking block, then the
            ' strategies by index, and the same save rules as the other two notifications.
            Dim bWasDirty As Boolean = Dirty

            moVote.VBAScriptChangedFinalCall()

            moRanking.VBAScriptChangedFinalCall()

            If Not bWasDirty And Dirty Then
                SaveSettings(msProfilePath, False)
            End If

            For nStraIndex As Integer = 0 To mcolStrategies.Count - 1
                Dim oStrategy As CStrategyBlockBase = DirectCast(mcolStrategies.GetByIndex(nStraIndex), CStrategyBlockBase)

                oStrategy.VBAScriptChangedFinalCall()

                If oStrategy.Dirty Then
                    Dim sPath As String = CStr(mcolStrategies.GetKey(nStraIndex))
                    oStrategy.SaveSettings(sPath, False)
                End If
            Next
        Catch Exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNATIVEEXCEPTION_INFO)
            modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNATIVEEXCEPTION_INFO, False)
        Finally

        End Try
    End Sub

    Private Sub CheckVersion(ByVal oIni As CIni)
        Dim bDirty As Boolean

        ' A missing Version/Number entry loads as an empty string, which marks a file written
        ' before versioning.
        Dim sVersion As String = oIni.LoadData("Version", "Number", "")

        ' Only unversioned files are converted; any non-empty version is left untouched, and the
        ' stamp is written only after a conversion, so reading a current file writes nothing.
        If sVersion = "" Then
            ConvertSettingsVersionNoneToOT2008PR2E(oIni)
            sVersion = "OT2008 PR2E"

            bDirty = True
        End If

        If bDirty Then
            oIni.SaveData("Version", "Number", sVersion)
        End If
    End Sub

    Private Sub ConvertSettingsVersionNoneToOT2008PR2E(ByVal oIni As CIni)
        'version none was OT2008PR2E "before versioning was enabled", so there's no known difference in settings to convert

        Dim eVoteMethod As CBlockVoting.enuVoteMethod = CType(oIni.LoadData("General", "FilterMethod", CBlockVoting.enuVoteMethod.enuBestRank), CBlockVoting.enuVoteMethod)

        ' A missing FilterMethod key loads as enuBestRank, so such files are left unchanged here
        ' as well; only a stored non-best-rank method gets RateSystemsBy set to enuTopScore.
        If eVoteMethod <> CBlockVoting.enuVoteMethod.enuBestRank Then
            'legacy bestrank rating is "top score", but there's no way to tell for other filter methods
            'set this rank for them

            oIni.SaveData("General", "RateSystemsBy", CBlockSystemRanking.enuOrderMethod.enuTopScore)
        End If
    End Sub

    ''' <summary>
    ''' Delete scripts of this block known so far.
    ''' </summary>
    ''' <param name="sStrategy">The full path and name of the strategy.</param>
    ''' <param name="sNameRoot">Delete the scripts whose file name begins with this root.</param>
    ''' <remarks>Do not invoke for 'official script files root'.</remarks>
    Friend Shared Sub DeleteScriptsOfThisBlock(ByVal sStrategy As String, ByVal sNameRoot As String)
        ' Lists every script file of the strategy project for this strategy as full paths.
        Dim asPaths() As String = VTVBA80.CIDE.GetScriptFilesForProject(VTBase80.enuVBACompileProject.TS_pSTRA, sStrategy)

        For nScriptIndex As Integer = 0 To asPaths.Length - 1
            ' The last backslash-separated part is the bare file name, so the root is matched
            ' against the name and not the folder.
            Dim saParts() As String = Split(asPaths(nScriptIndex), "\")

            ' InStr returns 1 only when the trimmed file name starts with the trimmed root,
            ' compared case-insensitively. For example, root "CondA" matches "conda_1.bas" but not
            ' "XCondA.bas", where the position is 2.
            If InStr(saParts(saParts.Length - 1).Trim, sNameRoot.Trim, CompareMethod.Text) = 1 Then
                CIDE.DeleteScriptWithFullPath(asPaths(nScriptIndex))
            End If
        Next
    End Sub

    Public Shared Function GetNewPath(ByVal sStrategyIn As String, ByVal sReserved As String, ByRef sPath As String, ByRef sStrategyOut As String) As Boolean
        Const sPROC_NAME As String = "GetNewPath()"
        Const sHR_MSG As String = ""
        Const sHR_TITLE As String = ""

        Dim sNATIVEEXCEPTION_INFO As String = String.Empty

        Try
            Dim sTemp As String

            ' InputBox gives an empty string on Cancel, so cancelling and entering only blanks
            ' both leave the function returning False.
            sTemp = Trim$(InputBox(modLocalize.TL("Enter the name for the strategy."), "Save As", sStrategyIn))
            If Len(sTemp) = 0 Then
                Exit Function
            ElseIf Len(sTemp) > 34 Then
                MsgBox(modLocalize.TL("'%1' is too long! maximum strategy name length is %2", sTemp, 34), MsgBoxStyle.Exclamation, modLocalize.TL("Name too long"))
                Exit Function
            End If

            ' A name counts as invalid when the fixup changes it. Because sStrategyOut is ByRef,
            ' it may already hold an altered name when the function returns False, so callers must
            ' check the result first.
            sStrategyOut = modAppUtils.FileNameFixup(sTemp)
            If sStrategyOut <> sTemp Then
                MsgBox(modLocalize.TL("'%1' is an invalid filename! Filenames cannot include the characters \/:?*""<>|", sTemp), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid filename"))
                Exit Function
            End If

            ' This second check again compares against the original input, not against the output
            ' of the file-name fixup.
            sStrategyOut = modDBUtils.SafeTableName(sTemp)
            If sStrategyOut <> sTemp Then
                MsgBox(modLocalize.TL("'%1' is an invalid name! Strategies cannot include the characters '""[]|`.!;", sTemp), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid filename"))
                Exit Function
            End If

            ' For an input such as "Trend" the path is AppPath\Strategies\Trend.ots, and an
            ' existing file there is refused. sPath stays set even if a later check fails.
            sPath = modAppUtils.AppPath + "\Strategies\" + sStrategyOut + ".ots"
            If modAppUtils.FileExists(sPath) Then
                MsgBox(modLocalize.TL("The strategy '%1' already exists!", sStrategyOut), MsgBoxStyle.Exclamation, modLocalize.TL("Duplicate strategy name"))
                Exit Function
            End If

            ' The reserved name is compared case-insensitively, so any casing of it is refused.
            If StrComp(sStrategyOut, sReserved, CompareMethod.Text) = 0 Then
                MsgBox(modLocalize.TL("The name '%1' is reserved and cannot be used as a strategy name!", sReserved), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid strategy name"))
                Exit Function
            End If

            ' Only this line sets True; every earlier exit, and any exception that is logged,
            ' leaves the default False.
            GetNewPath = True
        Catch Exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNATIVEEXCEPTION_INFO)
            modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNATIVEEXCEPTION_INFO, False)
        Finally

        End Try
    End Function
End Class
