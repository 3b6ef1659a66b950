Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTEditor80
Imports VTVBA80
Imports VTUtility80
Imports VTVendorUtils80
Imports System.Windows.Forms

Partial Public Class CSymbolListManager
#Region "  *** MEMBER VARIABLES ***  "
	'************************************************************************************************
	' Member variables and constants that are not part of a collection go here. Dimension them here
	' like this and documents what they are for, like this:
	'************************************************************************************************

	' SQL Table used for CSymbolList objects
	' SQL Table used for CSymbolListFolder objects
	' SQL Database DSN containing the CSymbolList and CSymbolListFolder tables
#End Region




	Private Sub SetListData(ByVal oSymbolList As CSymbolList, ByVal rsList As DAO.Recordset)

		' These fields are cast without ScreenForNull, so a Null value here throws. The database
		' must always fill them.
		oSymbolList.ListID = CType(rsList.Fields("ListID").Value, String)
		oSymbolList.FolderID = CType(rsList.Fields("FolderID").Value, String)
		oSymbolList.FolderLookupID = CType(rsList.Fields("FolderLookupID").Value, String)
		oSymbolList.ParentListID = CType(rsList.Fields("ParentListID").Value, String)
		oSymbolList.Description = CType(ScreenForNull(rsList.Fields("Description").Value, ""), String)
		oSymbolList.Script = CType(ScreenForNull(rsList.Fields("Script").Value, ""), String)
		oSymbolList.SQLText = CType(ScreenForNull(rsList.Fields("SQLText").Value, ""), String)
		oSymbolList.Template = CType(ScreenForNull(rsList.Fields("Template").Value, ""), String)
		' A Null date becomes 1 Jan 1990 and is treated as never edited or calculated.
		oSymbolList.LastEdited = CType(ScreenForNull(rsList.Fields("LastEdited").Value, New Date(1990, 1, 1)), Date)
		oSymbolList.LastCalculated = CType(ScreenForNull(rsList.Fields("LastCalculated").Value, New Date(1990, 1, 1)), Date)
		oSymbolList.IsAlwaysAnalyzed = CType(rsList.Fields("IsAlwaysAnalyzed").Value, Boolean)

		'  note:  the meaning of "Analyzed" was changed for version 5.0 or later.  Now, this value is
		'  stored as a field in a profile list and a column in a SQL list.  It used to refer to a
		'  correctly calculated list in the main db.  To smooth the process of transferring lists from
		'  a SQL workstation to a profile, the IsAnalyzed function was added.  It will return a .T. for
		'  (a) any list already analyzed and (b) for all system lists (where the folder is always analyzed
		'  and IsAnalyzed is always .T.);  it will only return an .F. for unanalyzed custom lists that
		'  are selected to "never need analysis."
		If Not msUserDatabase.Length = 0 Then
			oSymbolList.IsAnalyzed = GetProfileListAnalyzed(oSymbolList.ListID)
		Else
			oSymbolList.IsAnalyzed = oSymbolList.IsAlwaysAnalyzed
		End If

		oSymbolList.IsDeletable = CType(rsList.Fields("IsDeletable").Value, Boolean)
		oSymbolList.IsEditable = CType(rsList.Fields("IsEditable").Value, Boolean)
		oSymbolList.IsQueryBased = CType(rsList.Fields("IsQueryBased").Value, Boolean)
		' BasedOn is stored uppercased, so later comparisons against it must use uppercase
		' letters.
		oSymbolList.BasedOn = Char.ToUpper(CType(rsList.Fields("BasedOn").Value, Char))

		'UPGRADE_WARNING: Couldn't resolve default property of object rsList.Fields(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		oSymbolList.IsViewable = CType(rsList.Fields("IsViewable").Value, Boolean)

		' Get the symbol count for the list
		oSymbolList.Count = CType(rsList.Fields("TotalCount").Value, Integer)

		' get the periodicity & compression
		oSymbolList.Periodicity = CType(CType(rsList.Fields("Periodicity").Value, Integer), VTBase80.enuPeriodicity)
		oSymbolList.Compression = rsList.Fields("Compression").Value

		'  populate the CSymbolList object's OmniScript property
		LoadOmniScript(CType(ScreenForNull(rsList.Fields("Script").Value, ""), String), oSymbolList, True)

		'  set the field name for the symbol list
		If Not oSymbolList.IsQueryBased Then AddListDBField(oSymbolList, False)

	End Sub
	Private Function LoadStaticList(ByVal colFolders As CSymbolListFolderCollection) As Boolean
		Dim oFolder As CSymbolListFolder

		If colFolders Is Nothing Then colFolders = Folders

		' get the MySymbols folder
		oFolder = GetMySymbolsFolder(colFolders)

		' add it to the Folders collection
		If Not oFolder Is Nothing Then
			' Contains stops a reload from inserting the folder twice. Insert(0) keeps this folder
			' first.
			If Not colFolders.Contains(oFolder) Then
				colFolders.Insert(0, oFolder)
			End If
		End If

		LoadStaticList = (oFolder IsNot Nothing)

	End Function
	Private Function LoadStaticListProfile(ByVal colFolders As CSymbolListFolderCollection) As Boolean
		Dim oFolder As CSymbolListFolder

		If colFolders Is Nothing Then colFolders = Folders

		' get the MySymbols folder
		oFolder = GetMySymbolsProfileFolder(colFolders)

		' add it to the Folders collection
		If Not oFolder Is Nothing Then
			If Not colFolders.Contains(oFolder) Then
				colFolders.Insert(0, oFolder)
			End If
		End If

		LoadStaticListProfile = (oFolder IsNot Nothing)

	End Function
	Public Function LoadCustomGroups(ByVal colFolders As CSymbolListFolderCollection) As Boolean
		Dim oFolder As CSymbolListFolder
		Dim oGroup As CCustomGroup
		Dim oNewList As CSymbolList
		Dim sNativeInfo As String = String.Empty

		Try

			If colFolders Is Nothing Then colFolders = Folders

			' get the "My Groups" folder. If it is not avaible, there are no custom groups
			oFolder = GetMyGroupsFolder(colFolders)

			If Not oFolder Is Nothing Then

				If Not colFolders.Contains(oFolder) Then
					' The folder with ID "0" stays at the top, and My Groups goes directly after
					' it. Without it, My Groups becomes the first folder.
					If FindFolderByID(colFolders, "0") Is Nothing Then
						colFolders.Insert(0, oFolder)
					Else
						colFolders.Insert(1, oFolder)
					End If
				End If

				' clear the list
				oFolder.Lists.Clear()

				' loop through all groups in this database
				'UPGRADE_WARNING: Couldn't resolve default property of object goGroupsManager.Groups(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				For Each oGroup In goGroupsManager.Groups.Values

					' create a list
					oNewList = New CSymbolList(oGroup.DisplayName, oFolder.FolderID)
					' A custom group list uses the group's symbol as its ListID, so its ListID is
					' not numeric.
					oNewList.ListID = oGroup.Symbol
					oNewList.SetDefaultProperties(enuListType.enuCustomGroup)
					oNewList.Count = oGroup.Count

					oFolder.AddList(oNewList)
				Next

			End If
			LoadCustomGroups = (oFolder IsNot Nothing)

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function
	Public Sub UpdateListCount(ByVal sListId As String, ByVal nNewCount As Integer)

		Dim oList As CSymbolList
		Dim sNativeInfo As String = String.Empty

		Try
			' An unknown ID leaves every list unchanged.
			oList = FindListByID(Folders, sListId)
			If Not oList Is Nothing Then
				oList.Count = nNewCount
			End If

			oList = Nothing

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Sub
	Public Sub UpdateListCountByName(ByVal sListName As String, ByVal nNewCount As Integer)

		Dim oList As CSymbolList
		Dim sNativeInfo As String = String.Empty

		Try
			' The lookup is by name, so when several lists share a name, only the one
			' FindListByName returns is updated.
			oList = FindListByName(sListName)
			If Not oList Is Nothing Then
				oList.Count = nNewCount
			End If

			oList = Nothing

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Sub
	Friend Function UpdateDBWithListInfo(ByVal sSQLString As String, ByVal nListType As enuListType) As Boolean

		Dim db As DAO.Database
		Dim numRecordsChanged As Integer = 0

		db = GetCorrectDAODatabase(nListType)
		' Returns True only when the statement changed at least one row. nListType must map to a
		' database, because Nothing here would throw.
		db.Execute(sSQLString)
		numRecordsChanged = db.RecordsAffected
		Return (numRecordsChanged > 0)

	End Function
	''' <summary>
	''' Pair trader lists and other unmapped types get Nothing here, even though the DAO mapping
	''' below gives pair trader the system lists database. Callers must check for Nothing.
	''' </summary>
	Private Function GetCorrectDBConnection(ByVal nListType As enuListType) As CADOConnection
		Select Case nListType

			Case enuListType.enuSystemList, enuListType.enuCustomList, enuListType.enuIndustryGroupList
				Return DBSystemLists
			Case enuListType.enuStaticSymbolList
				Return DBProfileLists
			Case Else
				Return Nothing
		End Select

	End Function
	Private Function GetCorrectDAODatabase(ByVal nListType As enuListType) As DAO.Database

		Select Case nListType

			Case enuListType.enuSystemList, enuListType.enuCustomList, enuListType.enuIndustryGroupList
				Return DAOSystemLists
			Case enuListType.enuStaticSymbolList
				Return goGlobals.gdbProfile
			Case enuListType.enuPairTrader
				Return DAOSystemLists
			Case Else
				Return Nothing
		End Select

	End Function
	Private Function GetNewID(ByVal bForList As Boolean, ByVal nListType As enuListType) As Integer

		Dim rs As DAO.Recordset = Nothing
		Dim db As DAO.Database
		Dim sSQLString As String

		' Folder IDs for static lists come from the system lists database, not the profile, so
		' they share one sequence with the other folders.
		If bForList = False AndAlso nListType = enuListType.enuStaticSymbolList Then
			' if this is a folder for a static list, get it from the system lists database instead of the
			' user profile database.
			db = GetCorrectDAODatabase(enuListType.enuSystemList)
		Else
			db = GetCorrectDAODatabase(nListType)
		End If
		sSQLString = String.Format("SELECT [MAX/MIN]([{0}]) AS [MinMaxId] " & _
											"FROM [{1}]", _
											CStr(IIf(bForList, "ListID", "FolderID")), _
											CStr(IIf(bForList, msSQLSymbolListTable, msSQLSymbolFolderTable)))

		Try
		Select Case nListType
			Case enuListType.enuCustomList, enuListType.enuPairTrader
				' for custom lists, service & pair trader lists, get the minimum ListID
				' and use a negative sequence less than -1
				sSQLString = Replace(sSQLString, "[MAX/MIN]", "MIN")
				If bForList Then
					' Static lists take IDs at or below MYSYMBOLS_LIST_ID_START. This filter keeps
					' them out of the custom sequence, so a new custom ID stays between them and
					' -1. For example, a minimum of -7 gives -8.
					sSQLString &= " WHERE ListId > " & MYSYMBOLS_LIST_ID_START
				End If

				rs = db.OpenRecordset(sSQLString, DAO.RecordsetTypeEnum.dbOpenDynaset, DAO.RecordsetOptionEnum.dbReadOnly)
				' An empty table, a Null MIN, or a minimum of 0 or above starts the negative
				' sequence at -1.
				If rs.EOF OrElse _
				 IsDBNull(rs.Fields("MinMaxId").Value) OrElse _
				 CInt(rs.Fields("MinMaxId").Value) > -1 Then

					Return -1
				Else
					Return CInt(rs.Fields("MinMaxId").Value) - 1

				End If

			Case enuListType.enuStaticSymbolList

				sSQLString = Replace(sSQLString, "[MAX/MIN]", "MIN")

				rs = db.OpenRecordset(sSQLString, DAO.RecordsetTypeEnum.dbOpenDynaset, DAO.RecordsetOptionEnum.dbReadOnly)
				' Static lists count down from MYSYMBOLS_LIST_ID_START. An empty table gives
				' -1000000, and a minimum of -1000004 gives -1000005.
				If rs.EOF OrElse _
				 IsDBNull(rs.Fields("MinMaxId").Value) OrElse _
				 CInt(rs.Fields("MinMaxId").Value) > MYSYMBOLS_LIST_ID_START Then

					Return MYSYMBOLS_LIST_ID_START
				Else
					Return CInt(rs.Fields("MinMaxId").Value) - 1

				End If

			Case enuListType.enuSystemList, enuListType.enuIndustryGroupList

				' for system lists, get the maximum ListID and add 1
				sSQLString = Replace(sSQLString, "[MAX/MIN]", "MAX")
				rs = db.OpenRecordset(sSQLString, DAO.RecordsetTypeEnum.dbOpenDynaset, DAO.RecordsetOptionEnum.dbReadOnly)
				' System and industry group IDs count up from 1. A maximum of 42 gives 43, and an
				' empty table gives 1.
				If rs.EOF OrElse _
				 IsDBNull(rs.Fields("MinMaxId").Value) OrElse _
				 CInt(rs.Fields("MinMaxId").Value) < 1 Then

					Return 1
				Else
					Return CInt(rs.Fields("MinMaxId").Value) + 1

				End If
		End Select
		Finally
			If Not rs Is Nothing Then rs.Close()
		End Try

	End Function
	Private Function GetNewID_DAO(ByVal bForList As Boolean, ByVal nListType As enuListType) As Integer
		' Gets a new ListID or FolderID from the system lists database for a list of the given ListType.
		Dim nNewID As Integer = 0
		Dim newId As Object = DBNull.Value
		' MIN is used only for custom lists; every other type takes MAX and counts up. This query
		' always reads the system lists database, whatever the list type.
		Dim sSQL As String = String.Format("SELECT {0}([{1}]) As NewID FROM [{2}]", _
											Convert.ToString(IIf(nListType = enuListType.enuCustomList, "MIN", "MAX")), _
											Convert.ToString(IIf(bForList, "ListID", "FolderID")), _
											Convert.ToString(IIf(bForList, msSQLSymbolListTable, msSQLSymbolFolderTable)))
		Dim db As DAO.Database = DAOSystemLists
		Dim rs As DAO.Recordset = db.OpenRecordset(sSQL)
		' The aggregate returns a single row, so newId ends up holding that row's value, or stays
		' DBNull when nothing is returned.
		Do Until rs.EOF
			'UPGRADE_WARNING: Couldn't resolve default property of object newId. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			newId = rs.Fields("NewID").Value
			rs.MoveNext()
		Loop
		rs.Close()
		If nListType = enuListType.enuCustomList Then
			' Custom lists count down from -1, so a minimum of -3 gives -4. Everything else counts
			' up from 1, so a maximum of 9 gives 10.
			If IsDBNull(newId) OrElse CType(newId, Integer) > -1 Then
				nNewID = -1
			Else
				nNewID = CType(newId, Integer) - 1
			End If
		Else
			If IsDBNull(newId) OrElse CType(newId, Integer) < 1 Then
				nNewID = 1
			Else
				nNewID = CType(newId, Integer) + 1
			End If
		End If
		Return nNewID
	End Function
	Public Sub RenameSavedCriteriaRule(ByVal sOldName As String, ByVal sNewName As String)

		Dim oRule As CCriteriaRule
		Dim oFolder As CSymbolListFolder
		Dim oList As CSymbolList
		Dim bChanged As Boolean
		Dim sNativeInfo As String = String.Empty

		Try

			' loop through folders, lists in them and criteria rules in the lists
			For Each oFolder In Folders

				For Each oList In oFolder.Lists

					bChanged = False
					' Every matching rule in a list is renamed, not just the first one. The
					' OmniScript is rebuilt once per changed list so the stored script matches the
					' new names.
					For Each oRule In oList.CriteriaRules
						If oRule.Name = sOldName Then
							oRule.Name = sNewName
							bChanged = True
						End If
					Next
					If bChanged Then UpdateOmniScript(oList)
				Next
			Next

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub
	Public Sub UpdateSavedCriteriaRule(ByVal sOldName As String, ByVal oNewCriteriaRuleDefinition As CCriteriaRule)

		Dim oRule As CCriteriaRule
		Dim oFolder As CSymbolListFolder
		Dim oList As CSymbolList
		Dim bChanged As Boolean
		Dim sNativeInfo As String = String.Empty
		Dim sErrors As String

		Try

			' loop through folders, lists in them and criteria rules in the lists
			For Each oFolder In Folders

				For Each oList In oFolder.Lists

					bChanged = False
					For Each oRule In oList.CriteriaRules
						If oRule.Name = sOldName Then
							' update the rule in the list
							oNewCriteriaRuleDefinition.CopyTo(oRule, True)
							bChanged = True
						End If
					Next
					If bChanged Then
						UpdateOmniScript(oList)
						AnalyzeList(oList, True, sErrors)
					End If
				Next
			Next

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub
	Public Sub UpdateSavedCriteriaRuleFormula(ByVal sOldName As String, ByVal sNewFormula As String)

		Dim oRule As CCriteriaRule
		Dim oFolder As CSymbolListFolder
		Dim oList As CSymbolList
		Dim bChanged As Boolean
		Dim sNativeInfo As String = String.Empty
		Dim sErrors As String

		Try

			' loop through folders, lists in them and criteria rules in the lists
			For Each oFolder In Folders

				For Each oList In oFolder.Lists

					bChanged = False
					For Each oRule In oList.CriteriaRules
						If oRule.Name = sOldName Then
							' update the rule's formula only in the list
							oRule.RuleText = sNewFormula
							bChanged = True
						End If
					Next
					If bChanged Then
						UpdateOmniScript(oList)
						' A formula change alters which symbols pass the rule, so the list is
						' re-analyzed as well as rescripted.
						AnalyzeList(oList, True, sErrors)
					End If
				Next
			Next

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Sub
	Public Sub UpdateSavedCriteriaRuleDescription(ByVal sRuleName As String, ByVal sDescription As String)

		Dim oRule As CCriteriaRule
		Dim oFolder As CSymbolListFolder
		Dim oList As CSymbolList
		Dim bChanged As Boolean
		Dim sNativeInfo As String = String.Empty

		Try

			' loop through folders, lists in them and criteria rules in the lists
			For Each oFolder In Folders

				For Each oList In oFolder.Lists

					bChanged = False
					For Each oRule In oList.CriteriaRules
						If oRule.Name = sRuleName Then
							' update the rule's description only in the list
							oRule.Description = sDescription
							bChanged = True
						End If
					Next
					' Only the description changes, so the script is rebuilt but the list is not
					' re-analyzed.
					If bChanged Then UpdateOmniScript(oList)
				Next
			Next

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub
	Private Sub ConvertStartListsToObjects(ByVal colFolders As CSymbolListFolderCollection)
		ConvertStartListsToObjects(colFolders, False)
	End Sub
	Private Sub ConvertStartListsToObjects(ByVal colFolders As CSymbolListFolderCollection, ByVal bCustomListsOnly As Boolean)

		Dim oFolder As CSymbolListFolder
		Dim oStartList As CSymbolList
		Dim oList As CSymbolList
		Dim sListID As String

		If colFolders Is Nothing Then colFolders = Folders

		' Now, loop through folders, and through lists in them
		For Each oFolder In colFolders

			For Each oList In oFolder.Lists

				' AndAlso checks IsCustomGroup first, so CInt never runs on a custom group's
				' ListID, which holds a group symbol rather than a number. When bCustomListsOnly
				' is False, OrElse short-circuits and no ListID is converted at all.
				If Not bCustomListsOnly OrElse (Not oList.IsCustomGroup AndAlso CInt(oList.ListID) < 0) Then

					' start list collection
					oList.StartLists.Clear()

					' loop through the start list ids and add the objects to the collection
					For Each sListID In oList.StartListIDs

						' Start lists are looked up only within colFolders. An ID with no match is
						' logged and skipped, so StartLists can end up shorter than StartListIDs.
						oStartList = FindListByID(colFolders, sListID)
						If oStartList Is Nothing Then
							LogMsg("ConvertStartListsToObjects", " {0}: No list for this ListID.", sListID)
						Else
							oList.StartLists.AddList(oStartList)
						End If
					Next
				End If
			Next
		Next

	End Sub
End Class
