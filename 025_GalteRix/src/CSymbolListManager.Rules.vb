' Edits symbol lists and keeps their stored form in step: renaming lists, exporting and importing
' them, collecting lists by filter, and editing start lists, criteria rules and static symbols.
' Rename takes one of three storage paths by list kind: custom groups through
' goGroupsManager.Groups, static lists through the "My Symbols" folder under AppPath, and all
' other lists through an UPDATE on the symbol list table. Most edits change the list in memory
' first and then call UpdateOmniScript to persist it. The rule-moving, rule-deleting and
' static-symbol methods undo their in-memory change when that call returns False. In every method,
' an exception accepted by FilterNativeException is logged through LogError, and the function then
' returns its default value, False or Nothing.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80.modOTError
Imports VTUtility80.modStringsEx
Imports VTUtility80.modAppUtils
Imports VTUtility80.modDBUtils
Imports ADODB
Imports VCheck.modLocalize
Imports GalteRix.modMSAccessDB
Imports GalteRix.modNSDataMain
Imports System.Data.SqlClient
Imports System.Collections.Generic

Partial Public Class CSymbolListManager

#Region "CSymbolListManager Members"
#End Region

#Region "RenameList"
	''' <summary>
	''' Returns True only when the rename was applied. A blank name or a duplicate name shows a
	''' message box and returns False without changing anything.
	''' </summary>
	Public Function RenameList(ByVal oSymbolList As CSymbolList, ByVal sNewName As String) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim sSQL As String
			Dim sMsg As String

			Dim bIsSameName As Boolean

			' The comparison ignores case, so renaming "Tech" to "TECH" gives 0 and bIsSameName
			' True. Only the database branch at the end uses this flag, so that such a case-only
			' rename is not rejected as a duplicate of the list itself.
			bIsSameName = (String.Compare(sNewName, oSymbolList.ListName, True) = 0)

			' A name made only of whitespace, for example "   ", trims to length 0 and is refused
			' before any storage path is tried.
			If sNewName.Trim.Length = 0 Then
				Dim sCaption As String = "OmniScan List Edit"
				Dim sFmt As String = "The new name must contain one or more alphanumeric characters."
				NSMsgBox(sFmt, MsgBoxStyle.OkOnly, sCaption)
				RenameList = False
				Exit Function
			End If

			' A custom group name must differ both from every group name known to goGroupsManager
			' and from every list name checked by ListNameExists.
			If oSymbolList.IsCustomGroup Then
				'Custom group lists must have unique name
				If goGroupsManager.GroupNameExists(sNewName) OrElse ListNameExists(sNewName) Then
					Dim sMessageFmt As String
					sMessageFmt = "The Custom Group name '{0}' has already been used.{1}{1}Please select a unique name."
					' The text is formatted before TL is applied. Passing vbCrLf as {1} twice
					' leaves a blank line between the two sentences.
					sMsg = TL(String.Format(sMessageFmt, sNewName, vbCrLf))
					Dim sCaption As String = "Custom Group Edit"
					NSMsgBox(sMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, sCaption)
					RenameList = False
					Exit Function
				End If

				'Update the group
				goGroupsManager.Groups.Item(oSymbolList.ListID).Rename(sNewName)

				'Update the internal name on the display list
				oSymbolList.ListName = goGroupsManager.Groups.Item(oSymbolList.ListID).DisplayName

				'That ecapsulated exception handling in group prevents us from detecting
				'access violation on the dbase (as it used to be throwing errors instead).
				'Because of this, we'll always report sucess on custom group rename..
				RenameList = True
				' Returning here keeps the static and database branches below from also running
				' for a custom group list.
				Exit Function
			End If

			'Static lists must have unique name
			If oSymbolList.IsStatic Then
				' A static list name must not match a list already in the My Symbols folder or any
				' name found by ListNameExists. No exception is made for the list's own current
				' name.
				If goGroupsManager.ListExists(AppPath & "\My Symbols\", sNewName) OrElse ListNameExists(sNewName) Then
					Dim sMessageFmt As String
					sMessageFmt = "The list name '{0}' has already been used.{1}{1}Please select a unique name."
					sMsg = TL(String.Format(sMessageFmt, sNewName, vbCrLf))
					Dim sCaption As String = "My Symbols List Edit"
					NSMsgBox(sMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, sCaption)
					RenameList = False
					Exit Function
				End If

				' The old name is read from oSymbolList.ListName here, so this call must come
				' before ListName is overwritten on the next step.
				goGroupsManager.RenameList(AppPath & "\My Symbols\", oSymbolList.ListName, sNewName)

				'Update the internal name on the display list
				oSymbolList.ListName = sNewName

				RenameList = True
				Exit Function
			End If

			' A database-backed list may keep its own name in different case. Any other name that
			' ListNameExists finds is rejected in the Else branch.
			If bIsSameName OrElse Not ListNameExists(sNewName) Then
				' Placeholder order is {0} table name, {1} name escaped by SQLFixup, {2} ListID
				' and {3} the current time from DateFormatToUS, placed inside Access-style #...#
				' date delimiters.
				sSQL = "UPDATE [{0}] SET [ListName]='{1}', [LastEdited]=#{3}#" & "WHERE [ListID]={2}"
				sSQL = String.Format(sSQL, Me.msSQLSymbolListTable, SQLFixup(sNewName), oSymbolList.ListID, DateFormatToUS(Now))
				' ListName in memory changes only after UpdateDBWithListInfo reports success, so a
				' failed write leaves the object showing its stored name.
				If UpdateDBWithListInfo(sSQL, oSymbolList.ListType) Then 'ADO
					oSymbolList.ListName = sNewName
					RenameList = True
					Exit Function
				End If
			Else
				Dim sLocalMessageFmt As String
				sLocalMessageFmt = "The list name '{0}' has already been used.{1}{1}Please select a unique name."
				sMsg = TL(String.Format(sLocalMessageFmt, sNewName, vbCrLf))
				NSMsgBox(sMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "OmniScan")
			End If

			' Reached when the name is a duplicate or when the database update returned False.
			RenameList = False
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function
#End Region

#Region "ExportList"

	''' <summary>
	''' Places the single list in a temporary CSymbolListCollection so that the collection-based
	''' ExportSymbolLists can be reused. False is passed as its second argument, and its result is
	''' returned unchanged.
	''' </summary>
	Public Function ExportList(ByVal oSymbolList As CSymbolList) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim oSLC As CSymbolListCollection
			Dim bRetVal As Boolean

			oSLC = New CSymbolListCollection

			bRetVal = False

			'Add the symbol list to the collection
			oSLC.AddList(oSymbolList)

			'Export the collection
			bRetVal = ExportSymbolLists(oSLC, False)

			oSLC = Nothing

			'Store the result in the ExportList return value
			ExportList = bRetVal
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

#End Region

#Region "ExportAllCustomLists"
	''' <summary>
	''' Backs up only folders that are neither custom group folders nor static folders and whose
	''' FolderID is negative. Returns False without calling BackupSymbolLists when no folder
	''' qualifies; bManual is passed through unchanged.
	''' </summary>
	Public Function ExportAllCustomLists(ByVal bManual As Boolean) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim oSLFC As CSymbolListFolderCollection
			Dim oSLF As CSymbolListFolder

			Dim bRetVal As Boolean

			oSLFC = New CSymbolListFolderCollection

			bRetVal = False

			'Place all custom folders into the new folder collection
			For Each oSLF In Folders
				If Not oSLF.IsCustomGroupFolder AndAlso Not oSLF.IsStaticFolder Then
					' FolderID is a string converted with CInt. "-3" qualifies and "2" does not. A
					' non-numeric ID throws InvalidCastException.
					If CInt(oSLF.FolderID) < 0 Then
						oSLFC.AddFolder(oSLF)
					End If
				End If
			Next

			If oSLFC.Count > 0 Then
				'Only if there are folders to be exported
				bRetVal = BackupSymbolLists(oSLFC, bManual)
			End If

			oSLFC = Nothing
			oSLF = Nothing

			'Store the result in the ExportAllCustomLists return value
			ExportAllCustomLists = bRetVal
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function
#End Region

#Region "ImportDList"
	''' <summary>
	''' Delegates to ImportSymbolList and returns whatever list it produces for oFolder.
	''' </summary>
	Public Function ImportList(ByVal oFolder As CSymbolListFolder) As CSymbolList
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			ImportList = ImportSymbolList(oFolder)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function
#End Region

#Region "GetLists"
	''' <summary>
	''' Walks every folder except the one whose FolderID is "2". Each top-level list that passes
	''' both filters is added, and then that list's own GetLists adds further lists to the same
	''' collection using the same filters.
	''' </summary>
	Public Function GetLists(ByVal bAnalyzedOnly As Boolean, ByVal sBasedOn As String) As CSymbolListCollection
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim oReturnList As CSymbolListCollection
			Dim oSLF As CSymbolListFolder
			Dim oSL As CSymbolList

			oReturnList = New CSymbolListCollection

			For Each oSLF In Folders
				If oSLF.FolderID = "2" Then
					' Do nothing
				Else
					For Each oSL In oSLF.Lists
						' With bAnalyzedOnly False every list passes this test. With True only
						' lists whose IsAnalyzed is set pass.
						If bAnalyzedOnly = False OrElse oSL.IsAnalyzed Then
							' An empty sBasedOn accepts any list. Otherwise BasedOn must match
							' ignoring case, so "SP500" matches "sp500".
							If sBasedOn = "" OrElse String.Compare(oSL.BasedOn, sBasedOn, True) = 0 Then
								oReturnList.AddList(oSL)
							End If
						End If

						' This runs for every list, including ones that failed the filters, so
						' lists reached through a rejected list can still be returned.
						oSL.GetLists(oReturnList, bAnalyzedOnly, sBasedOn)
					Next
				End If
			Next

			GetLists = oReturnList
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

#End Region

#Region "AddStartList"
	''' <summary>
	''' Looks the start list up by ID across all Folders. An unknown ID returns False with no
	''' change; a found list is passed to the object overload.
	''' </summary>
	Public Function AddStartList(ByVal oSymbolList As CSymbolList, ByVal sSymbolListID As String) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim oStartList As CSymbolList

			oStartList = FindListByID(Folders, sSymbolListID)

			If oStartList IsNot Nothing Then
				AddStartList = AddStartList(oSymbolList, oStartList)
			Else
				AddStartList = False
				Exit Function
			End If
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	''' <summary>
	''' Adds the start list and returns UpdateOmniScript's result. If that call returns False, the
	''' added start list is not removed from oSymbolList.
	''' </summary>
	Public Function AddStartList(ByVal oSymbolList As CSymbolList, ByVal oStartList As CSymbolList) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			oSymbolList.AddStartList(oStartList)

			Return UpdateOmniScript(oSymbolList)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function
#End Region

#Region "DeleteStartList"
	''' <summary>
	''' Same lookup pattern as AddStartList: an unknown ID returns False; otherwise the object
	''' overload does the work.
	''' </summary>
	Public Function DeleteStartList(ByVal oSymbolList As CSymbolList, ByVal sSymbolListID As String) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim oStartList As CSymbolList

			'Get list of symbol for input list
			oStartList = FindListByID(Folders, sSymbolListID)

			If oStartList IsNot Nothing Then
				DeleteStartList = DeleteStartList(oSymbolList, oStartList)
			Else
				DeleteStartList = False
				Exit Function
			End If
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Function DeleteStartList(ByVal oSymbolList As CSymbolList, ByVal oStartList As CSymbolList) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			' The script is rewritten only when the list reports that it removed the start list.
			' Otherwise False is returned without touching storage.
			If oSymbolList.DeleteStartList(oStartList) Then
				Return UpdateOmniScript(oSymbolList)
			Else
				Return False
			End If
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function
#End Region

#Region "Add Blank Rule"

	''' <summary>
	''' Adds an empty rule and returns it to the caller for filling in. UpdateOmniScript is not
	''' called here, so the new rule is not persisted by this method.
	''' </summary>
	Public Function AddBlankRule(ByVal oSymbolList As CSymbolList) As CCriteriaRule
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Return oSymbolList.CriteriaRules.AddRule_Blank()
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

#End Region

#Region "AddRule"
	''' <summary>
	''' Appends the rule and returns the result of UpdateOmniScript. The rule is not removed from
	''' CriteriaRules when that call returns False.
	''' </summary>
	Public Function AddRule(ByVal oSymbolList As CSymbolList, ByRef oCriteriaRule As CCriteriaRule) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			oSymbolList.CriteriaRules.Add(oCriteriaRule)
			Return UpdateOmniScript(oSymbolList)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function
#End Region

#Region "DeleteRule"
	''' <summary>
	''' The rule object is read before RemoveAt so that it can be inserted again at the same index
	''' if saving fails. That keeps the rule order as it was before the call.
	''' </summary>
	Public Function DeleteRule(ByVal oSymbolList As CSymbolList, ByVal nIndex As Integer) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim oRule As CCriteriaRule

			If oSymbolList.CriteriaRules.Count >= nIndex Then
				oRule = oSymbolList.CriteriaRules.Item(nIndex)

				'Remove from set
				oSymbolList.CriteriaRules.RemoveAt(nIndex)

				'Update script for list and subsequent lists in the common criteria tree
				CreateOmniScript(oSymbolList, True)

				' CreateOmniScript with True runs first to regenerate the script after the
				' removal. UpdateOmniScript's result then decides between returning True and
				' restoring the rule.
				If UpdateOmniScript(oSymbolList) Then
					DeleteRule = True
					Exit Function
				Else
					'Re-add to collection if operation previously failed...
					oSymbolList.CriteriaRules.Insert(nIndex, oRule)
				End If
			End If
			Return False
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function
#End Region

#Region "MoveRuleUp/Down"
	''' <summary>
	''' Moves the rule one place earlier by removing it and inserting it at nIndex - 1. Index 0 is
	''' refused because nothing is above it. With [A,B,C] and nIndex 2 the list becomes [A,C,B]; if
	''' saving fails, removing at 1 and inserting at 2 gives back [A,B,C].
	''' </summary>
	Public Function MoveRuleUp(ByVal oSymbolList As CSymbolList, ByVal nIndex As Integer) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim oRule As CCriteriaRule

			If nIndex <> 0 Then
				If oSymbolList.CriteriaRules.Count >= nIndex Then
					oRule = oSymbolList.CriteriaRules.Item(nIndex)
					oSymbolList.CriteriaRules.RemoveAt(nIndex)
					oSymbolList.CriteriaRules.Insert(nIndex - 1, oRule)
					If UpdateOmniScript(oSymbolList) Then Return True
					oSymbolList.CriteriaRules.RemoveAt(nIndex - 1)
					oSymbolList.CriteriaRules.Insert(nIndex, oRule)
				End If
			End If

			Return False
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	''' <summary>
	''' Moves the rule one place later by removing it and inserting it at nIndex + 1. The last index
	''' is refused. With [A,B,C] and nIndex 0 the list becomes [B,A,C]; if saving fails, removing at
	''' 1 and inserting at 0 gives back [A,B,C].
	''' </summary>
	Public Function MoveRuleDown(ByVal oSymbolList As CSymbolList, ByVal nIndex As Integer) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim oRule As CCriteriaRule

			If nIndex <> (oSymbolList.CriteriaRules.Count - 1) Then
				If oSymbolList.CriteriaRules.Count >= nIndex Then
					oRule = oSymbolList.CriteriaRules.Item(nIndex)
					oSymbolList.CriteriaRules.RemoveAt(nIndex)
					oSymbolList.CriteriaRules.Insert(nIndex + 1, oRule)
					If UpdateOmniScript(oSymbolList) Then Return True
					oSymbolList.CriteriaRules.RemoveAt(nIndex + 1)
					oSymbolList.CriteriaRules.Insert(nIndex, oRule)
				End If
			End If

			Return False
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function
#End Region

#Region "UpdateRule_Text"

	''' <summary>
	''' Sets only RuleText and CriteriaRuleType on the given rule and returns the same object.
	''' SQLText is left unchanged, and nothing is persisted here.
	''' </summary>
	Public Function UpdateRule_Text(ByVal oCriteriaRule As CCriteriaRule, _
			ByVal enuRuleType As enuCriteriaRuleType, ByVal sRuleText As String) As CCriteriaRule
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			With oCriteriaRule
				.RuleText = sRuleText
				.CriteriaRuleType = enuRuleType
			End With

			Return oCriteriaRule
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	''' <summary>
	''' An index at or beyond CriteriaRules.Count returns Nothing without changing any rule.
	''' Otherwise the matching rule is updated by the overload above.
	''' </summary>
	Public Function UpdateRule_Text(ByVal oSymbolList As CSymbolList, ByVal nRuleIndex As Integer, _
			ByVal enuRuleType As enuCriteriaRuleType, ByVal sRuleText As String) As CCriteriaRule
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			If nRuleIndex < oSymbolList.CriteriaRules.Count Then
				Return UpdateRule_Text(oSymbolList.CriteriaRules.Item(nRuleIndex), enuRuleType, sRuleText)
			End If

			Return Nothing
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

#End Region

#Region "UpdateRule_Range"
	''' <summary>
	''' Same bounds check as UpdateRule_Text: an index at or beyond Count returns Nothing. Otherwise
	''' the rule-object overload builds the rule's texts.
	''' </summary>
	Public Function UpdateRule_Range(ByVal oSymbolList As CSymbolList, ByVal nRuleIndex As Integer, _
			ByVal enuRuleType As enuCriteriaRuleType, ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, _
			ByVal decLowerValue As Decimal, ByVal decUpperValue As Decimal) As CCriteriaRule
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			Dim oCriteriaRule As CCriteriaRule

			If nRuleIndex < oSymbolList.CriteriaRules.Count Then
				oCriteriaRule = oSymbolList.CriteriaRules.Item(nRuleIndex)
				Return UpdateRule_Range(oCriteriaRule, enuRuleType, sFieldShortName, sFieldDisplayName, decLowerValue, decUpperValue)
			End If

			Return Nothing
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, _
				Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	''' <summary>
	''' Builds both the SQL filter and the display text from the range type. For any type other than
	''' the three range cases, only the field names and type change, and SQLText, RuleText and both
	''' bounds keep their old values.
	''' </summary>
	Public Function UpdateRule_Range(ByVal oCriteriaRule As CCriteriaRule, _
			ByVal enuRuleType As enuCriteriaRuleType, ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, _
			ByVal decLowerValue As Decimal, ByVal decUpperValue As Decimal) As CCriteriaRule
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			With oCriteriaRule
				.FieldShortName = sFieldShortName
				.FieldDisplayName = sFieldDisplayName
				.CriteriaRuleType = enuRuleType
				Select Case enuRuleType
					Case Is = enuCriteriaRuleType.enuFundamentalRangeBoth
						.LowerValue = decLowerValue
						.UpperValue = decUpperValue
						' Numbers in SQLText pass through NumericToUS, while the display text uses
						' Decimal.ToString, which follows the current culture. Field "PE" with 5
						' and 20 gives "[PE] >= 5 AND [PE] <= 20 AND [PE] IS NOT NULL".
						.SQLText = String.Format("[{0}] >= {1} AND [{0}] <= {2} AND [{0}] IS NOT NULL", _
								sFieldShortName, NumericToUS(decLowerValue), NumericToUS(decUpperValue))

						' IsUsingPercentage only adds "%" to the display text; the values in
						' SQLText are not scaled. Display name "Yield" with 2 and 4 shows "Yield
						' 2% To 4%".
						If .IsUsingPercentage Then
							.RuleText = String.Format("{0} {1}% To {2}%", sFieldDisplayName, decLowerValue.ToString, decUpperValue.ToString)
						Else
							.RuleText = sFieldDisplayName & " " & decLowerValue.ToString & " To " & decUpperValue.ToString
						End If
					' Only LowerValue is set, so UpperValue keeps whatever the rule held before.
					' Field "PE" with 10 gives "[PE] >= 10 AND [PE] IS NOT NULL" and the text "P/E
					' >= 10" when the display name is "P/E".
					Case Is = enuCriteriaRuleType.enuFundamentalRangeLowerOnly
						.LowerValue = decLowerValue
						.SQLText = String.Format("[{0}] >= {1} AND [{0}] IS NOT NULL", _
								sFieldShortName, NumericToUS(decLowerValue))
						If .IsUsingPercentage Then
							.RuleText = String.Format("{0} >= {1}%", sFieldDisplayName, decLowerValue.ToString)
						Else
							.RuleText = sFieldDisplayName & " >= " & decLowerValue.ToString
						End If
					' Mirrors the lower-only case: only UpperValue is set, and LowerValue is left
					' as it was.
					Case Is = enuCriteriaRuleType.enuFundamentalRangeUpperOnly
						.UpperValue = decUpperValue
						.SQLText = String.Format("[{0}] <= {1} AND [{0}] IS NOT NULL", _
								sFieldShortName, NumericToUS(decUpperValue))
						If .IsUsingPercentage Then
							.RuleText = String.Format("{0} <= {1}%", sFieldDisplayName, decUpperValue.ToString)
						Else
							.RuleText = sFieldDisplayName & " <= " & decUpperValue.ToString
						End If
				End Select
			End With

			Return oCriteriaRule
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function
#End Region

#Region "Add & Delete StaticSymbols"
	''' <summary>
	''' Each symbol is passed to StaticSymbols.Add as both of its arguments. If UpdateOmniScript
	''' then returns False, every symbol in the array is removed again by that same value, so the
	''' list returns to its earlier contents.
	''' </summary>
	Public Function AddStaticSymbol(ByVal oSymbolList As CSymbolList, ByVal sStaticSymbols() As String) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			For Each staticSymbol As String In sStaticSymbols
				Call oSymbolList.StaticSymbols.Add(staticSymbol, staticSymbol)
			Next
			If UpdateOmniScript(oSymbolList) Then
				Return True
			Else
				For Each staticSymbol As String In sStaticSymbols
					Call oSymbolList.StaticSymbols.Remove(staticSymbol)
				Next

				Return False
			End If
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	''' <summary>
	''' Removes each symbol and then persists the list. If UpdateOmniScript returns False, each
	''' symbol is added back with the same two-argument Add used by AddStaticSymbol.
	''' </summary>
	Public Function DeleteStaticSymbol(ByVal oSymbolList As CSymbolList, ByVal sStaticSymbols() As String) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty
		Try
			For Each staticSymbol As String In sStaticSymbols
				Call oSymbolList.StaticSymbols.Remove(staticSymbol)
			Next
			If UpdateOmniScript(oSymbolList) Then
				Return True
			Else
				For Each staticSymbol As String In sStaticSymbols
					Call oSymbolList.StaticSymbols.Add(staticSymbol, staticSymbol)
				Next

				Return False
			End If
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function
#End Region
End Class
