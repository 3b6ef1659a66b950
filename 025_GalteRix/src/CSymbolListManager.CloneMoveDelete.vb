' Loads, creates, clones, moves, deletes and renames symbol lists and their folders for the symbol
' list manager, keeping the in-memory folder and list collections in step with the list and folder
' tables. Most changes build a SQL string and pass it to UpdateDBWithListInfo with a list type
' that picks the target database, and they change the in-memory collections only when that call
' returns True. Each public member runs inside a Try whose Catch filter, FilterNativeException,
' gathers native details into sNativeInfo; LogError then records them. After logging, functions
' return their default value (False or Nothing). Analyzed flags are stored in the profile database
' through SetProfileListAnalyzed, and the method that changes them then calls
' UpdateAllAnalyzedList.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports VTUtility80.modUtilityMain
Imports dao
Imports System.IO

Partial Public Class CSymbolListManager

    ''' <summary>
    ''' Turns each subdirectory of AppPath\My Symbols into a static list in oStaticFolder, then sets
    ''' that list's Count from the symbol count read out of the directory. Returns False at once
    ''' when no folder is given.
    ''' </summary>
    Public Function LoadMySymbolsLists(oStaticFolder As CSymbolListFolder) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            If oStaticFolder Is Nothing Then
                Return False
            End If

            ' Directory.GetDirectories throws when the My Symbols directory does not exist, so a
            ' missing directory ends the load inside the Catch.
            Dim ps As String() = System.IO.Directory.GetDirectories(VTUtility80.modAppUtils.AppPath + "\My Symbols")
            Dim oList As CSymbolList
            Dim str As String
            Dim p As String
            ' IDs count down from MYSYMBOLS_LIST_ID_START and are reset on every call, so a reload
            ' hands out the same range again instead of continuing lower.
            mnLastMySymbolsId = MYSYMBOLS_LIST_ID_START
            For Each p In ps
                str = CFileDatabase.MakeReadableFileName(System.IO.Path.GetFileName(p))
                ' The comparison ignores case. A directory whose readable name matches
                ' MYSYMBOLS_LIST_NAME is not created as a new list, because it maps to the
                ' existing list with ID "0".
                If String.Compare(str, MYSYMBOLS_LIST_NAME, True) <> 0 Then
                    oList = New CSymbolList(str)
                    ' The decrement comes before the assignment, so with a start value S the first
                    ' directory gets S-1 and the second gets S-2.
                    mnLastMySymbolsId -= 1
                    oList.ListID = mnLastMySymbolsId.ToString()
                    oList.FolderID = "0"
                    oList.FolderLookupID = "0"
                    oList.SetDefaultProperties(enuListType.enuStaticSymbolList)
                    ' Adding only when Contains reports no match keeps a repeated load from
                    ' putting a second copy of the same list in the folder.
                    If Not oStaticFolder.Lists.Contains(oList) Then
                        oStaticFolder.Lists.AddList(oList)
                    End If
                Else
                    ' FindListByID may find nothing, which is why the count update below is
                    ' guarded.
                    oList = Me.FindListByID(Nothing, "0")
                End If
                If (Not oList Is Nothing) Then
                    ' The count is read from directory p for both new lists and the existing ID
                    ' "0" list.
                    oList.Count = CCustomGroupManager.ReadSymbolsCount(p)
                End If
            Next
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Empties only the in-memory lists of the folder with MYSYMBOLS_FOLDER_ID. No database rows or
    ''' directories are touched, and nothing happens when that folder is not found.
    ''' </summary>
    Public Sub ClearMySymbolsFolder()
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oFolder As CSymbolListFolder = FindFolderByID(Folders, MYSYMBOLS_FOLDER_ID)
            If oFolder IsNot Nothing Then oFolder.Lists.Clear()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one row for an existing list object into the list table, then calls AddListDBField.
    ''' Returns False when UpdateDBWithListInfo reports failure.
    ''' </summary>
    Public Function AddListToDB(oSymbolList As CSymbolList) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim bResult As Boolean
            Dim sSQL As String = ""
            bResult = True 'assume success

            With oSymbolList
                ' Placeholders are reused: {1} fills both ListID and ParentListID, and {3} fills
                ' both ListName and Description. FolderLookupID, IsAlwaysAnalyzed and TotalCount
                ' are written as 0. LastEdited gets the current time in US format between #
                ' delimiters, which is the Jet date literal form. Text values go through SQLFixup
                ' before being quoted.
                sSQL = String.Format("INSERT INTO [{0}] ([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[LastEdited],[SQLText],[Script]) VALUES ({1},{2},0,{1},'{3}','{3}',{10},{11},{12},{13},0,{4},'{5}',0,{6},{7},#{8}#,'{9}','{14}')",
                    msSQLSymbolListTable, .ListID, .FolderID, VTUtility80.modDBUtils.SQLFixup(.ListName), .IsQueryBased, .BasedOn, CInt(.Periodicity), .Compression, VTUtility80.modDBUtils.DateFormatToUS(Now), VTUtility80.modDBUtils.SQLFixup(.SQLText), .IsEditable, .IsViewable, .IsDeletable, .IsAnalyzed, VTUtility80.modDBUtils.SQLFixup(.Script))
                bResult = Not msUserDatabase.Length = 0

                ' The list's own type picks the database the insert runs against.
                If Not UpdateDBWithListInfo(sSQL, .ListType) Then
                    Return False
                End If
            End With
            ' AddListDBField is reached only after the insert succeeds.
            AddListDBField(oSymbolList, True)

            Return True

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Copies a list into oFolder under a unique name from FindNewListName and a new ID from
    ''' GetNewID for the new type. On success the clone is added to the folder, given its field,
    ''' filled with the source's members and marked analyzed in the profile; on a failed insert it
    ''' returns Nothing. oFolder must not be Nothing, because its FolderID is read before any
    ''' insert.
    ''' </summary>
    Public Function CloneList(oSymbolList As CSymbolList, nNewListType As enuListType, oFolder As CSymbolListFolder) As CSymbolList
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oNewList As New CSymbolList(FindNewListName(oSymbolList.ListName, True))
            Dim sSQL As String

            With oNewList
                ' Whatever the source's flags are, the clone is always editable, deletable,
                ' viewable and analyzed, and never always-analyzed.
                .IsAnalyzed = True
                .IsAlwaysAnalyzed = False
                .IsEditable = True
                .IsDeletable = True
                .IsViewable = True
                .IsQueryBased = oSymbolList.IsQueryBased
                .BasedOn = oSymbolList.BasedOn
                .ListType = nNewListType
                .Count = oSymbolList.Count
                .Description = oSymbolList.Description
                .FolderID = oFolder.FolderID
                .Script = oSymbolList.Script
                .UpdateInterval = oSymbolList.UpdateInterval
                .UpdatePeriodically = oSymbolList.UpdatePeriodically
                .ListID = Convert.ToString(GetNewID(True, nNewListType))
                ' The clone's query selects Symbols rows whose column named after the clone's
                ' short name is nonzero. AddSymbolsToClonedList fills exactly that column.
                .SQLText = String.Format("[{0}] <> 0", .ListShortName)
                ' A clone is its own parent, as in AddListToDB.
                .ParentListID = .ListID
                LoadOmniScript(.Script, oNewList, False)

                ' Here the four flags are written as -1, Jet's True, and TotalCount carries the
                ' source's Count instead of 0.
                sSQL = String.Format("INSERT INTO {0} ([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[LastEdited],[SQLText],[Script]) VALUES ({1},{2},0,{1},'{3}','{3}',-1,-1,-1,-1,0,{4},'{5}',{6},{7},{8},#{9}#,'{10}','{11}')",
                            msSQLSymbolListTable, .ListID, .FolderID, VTUtility80.modDBUtils.SQLFixup(.ListName), .IsQueryBased, .BasedOn, .Count, CInt(.Periodicity), .Compression, VTUtility80.modDBUtils.DateFormatToUS(Now), VTUtility80.modDBUtils.SQLFixup(.SQLText), VTUtility80.modDBUtils.SQLFixup(.Script))
            End With

            ' The target database is chosen by the clone's type, nNewListType.
            If UpdateDBWithListInfo(sSQL, nNewListType) Then
                oFolder.Lists.AddList(oNewList)
                ' AddListDBField runs before the membership copy, which writes into the column
                ' named by the clone's short name.
                AddListDBField(oNewList, True)
                AddSymbolsToClonedList(oSymbolList.ListShortName, oNewList.ListShortName)
                SetProfileListAnalyzed(oNewList.ListID, True)
                Return oNewList
            Else
                Return Nothing
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Runs a single UPDATE on Symbols that copies the original list's column into the clone's
    ''' column for every row where the original is nonzero. Rows where it is zero are left
    ''' unchanged. The UPDATE goes through DAOSystemLists rather than UpdateDBWithListInfo, so list
    ''' type does not pick its target. It has no Catch of its own, so errors surface in CloneList's
    ''' handler.
    ''' </summary>
    Private Sub AddSymbolsToClonedList(sOriListShortName As String, sClonedListShortName As String)
        Dim sSQL As String
        sSQL = "UPDATE [Symbols] SET [" & VTUtility80.modDBUtils.SQLFixup(sClonedListShortName) & "] = [" & VTUtility80.modDBUtils.SQLFixup(sOriListShortName) & "] WHERE [" & VTUtility80.modDBUtils.SQLFixup(sOriListShortName) & "] <> 0"
        DAOSystemLists.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' Moves a list to another folder in the database and in memory. Returns False without touching
    ''' the database when either folder cannot be found.
    ''' </summary>
    Public Function MoveList(oSymbolList As CSymbolList, sNewFolderID As String) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sSQL As String = ""

            ' The folder ID is passed through SQLFixup but not quoted, so it must be numeric text.
            sSQL = String.Format("UPDATE [{0}] SET [FolderID]={1}, [LastEdited]=#{2}# WHERE [ListID]={3}", msSQLSymbolListTable, VTUtility80.modDBUtils.SQLFixup(sNewFolderID), VTUtility80.modDBUtils.DateFormatToUS(Now), oSymbolList.ListID)

            ' The source folder is found from the list's current FolderID, so FolderID must not
            ' change until after this lookup; that is why it is assigned last.
            Dim oOriFolder As CSymbolListFolder = FindFolderByID(Folders, oSymbolList.FolderID)
            Dim oNewFolder As CSymbolListFolder = FindFolderByID(Folders, sNewFolderID)

            If oOriFolder Is Nothing OrElse oNewFolder Is Nothing Then
                Return False
            End If

            If UpdateDBWithListInfo(sSQL, oSymbolList.ListType) Then
                ' When both IDs name the same folder, the list is removed and then added back to
                ' that same folder.
                If oOriFolder.Lists.Contains(oSymbolList) Then oOriFolder.Lists.Remove(oSymbolList)
                If Not oNewFolder.Lists.Contains(oSymbolList) Then oNewFolder.Lists.AddList(oSymbolList)
                oSymbolList.FolderID = sNewFolderID
                Return True
            Else
                Return False
            End If
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Prompting overload: it forwards to the two-argument form with bSilent False.
    ''' </summary>
    Public Function DeleteFolder(oFolder As CSymbolListFolder) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            Return DeleteFolder(oFolder, False)


        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Deletes a folder, its list rows and its folder row. Unless bSilent is set, it asks the user
    ''' first and returns False on any answer but Yes. The message adjusts for plurals, for example
    ''' one list gives "1 list that is" and three give "3 lists that are".
    ''' </summary>
    Public Function DeleteFolder(oFolder As CSymbolListFolder, bSilent As Boolean) As Boolean
        Dim nResult As MsgBoxResult
        Dim sNativeInfo As String = String.Empty
        Try

            Dim oSymbolList As CSymbolList
            Dim sListIDs As String
            Dim sSQL = ""
            sListIDs = ""

            If Not bSilent Then
                If oFolder.Lists.Count > 0 Then
                    nResult = modGeneral.NSMsgBox(String.Format("Deleting the folder '{0}' will delete the" + vbCrLf + "{1} list{2} that {3} contained in it.  Continue?", oFolder.FolderName, oFolder.Lists.Count.ToString(), IIf(oFolder.Lists.Count > 1, "s", ""), IIf(oFolder.Lists.Count > 1, "are", "is")), MsgBoxStyle.YesNo + MsgBoxStyle.Question, "OmniScan Editor")
                Else
                    nResult = modGeneral.NSMsgBox("Are you sure you want to delete the folder '" + oFolder.FolderName + "'?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "OmniScan Editor")
                End If
            End If

            ' When bSilent is True, OrElse skips nResult, which was never assigned on that path.
            If bSilent OrElse nResult = MsgBoxResult.Yes Then

                ' One statement removes every list row in the folder from the database, always
                ' routed as a system list, and its result is not checked. These lists do not go
                ' through DeleteList, so its group and static-list branches do not run here.
                sSQL = String.Format("DELETE FROM {0} WHERE [FolderID]={1}", msSQLSymbolListTable, oFolder.FolderID)
                UpdateDBWithListInfo(sSQL, enuListType.enuSystemList)

                If oFolder.Lists.Count > 0 Then
                    ' Lists.Clear runs only after the loop, so the collection is not changed while
                    ' For Each is walking it.
                    For Each oSymbolList In oFolder.Lists
                        If sListIDs.Length > 0 Then
                            sListIDs &= ","
                        End If
                        sListIDs &= String.Format("'{0}'", oSymbolList.ListID)
                        modDataGlobal.goTechnicalScans.DeleteList(oSymbolList)
                    Next
                    oFolder.Lists.Clear()
                End If

                sSQL = String.Format("DELETE FROM {0} WHERE [FolderID] = {1}", msSQLSymbolFolderTable, oFolder.FolderID)

                ' The folder leaves Folders only if its row was deleted.
                If UpdateDBWithListInfo(sSQL, enuListType.enuSystemList) Then
                    Me.Folders.Remove(oFolder)
                End If

                Return True
            Else
                Return False
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the custom lists in folders with a negative numeric ID, then every folder row with a
    ''' negative ID. CInt throws if a FolderID is not numeric. Lists of other types in those folders
    ''' are left in place, and the Folders collection itself is not changed here.
    ''' </summary>
    Public Function DeleteCustomFolders() As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim sSQL As String
        Try

            'First delete the custom lists in custom folders
            For Each oFolder In Folders
                If CInt(oFolder.FolderID) < 0 Then
                    ' Matching lists are gathered first because DeleteList removes each one from
                    ' oFolder.Lists, which would break a For Each over that same collection.
                    Dim oToDelete As New List(Of CSymbolList)
                    For Each oList In oFolder.Lists
                        If oList.ListType = enuListType.enuCustomList Then
                            oToDelete.Add(oList)
                        End If
                    Next
                    For Each oList In oToDelete
                        ' This is the silent overload, so no prompt is shown per list.
                        DeleteList(oList, True)
                    Next
                End If
            Next

            'Then delete the custom folders
            sSQL = ""
            sSQL = String.Format("DELETE FROM {0} WHERE [FolderID] < 0", msSQLSymbolFolderTable)
            ' Only the result of the folder-row delete is returned; the results of the individual
            ' DeleteList calls are ignored.
            Return UpdateDBWithListInfo(sSQL, enuListType.enuSystemList)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Prompting overload: it forwards to the two-argument form with bSilent False.
    ''' </summary>
    Public Function DeleteList(oSymbolList As CSymbolList) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            Return DeleteList(oSymbolList, False)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Deletes one list by one of three paths: custom groups are removed through the groups
    ''' manager, static lists through a CCustomGroupManager on their My Symbols path, and all others
    ''' by deleting their row. Returns False when the list's folder is not found (checked before any
    ''' prompt) or when the user declines.
    ''' </summary>
    Public Function DeleteList(oSymbolList As CSymbolList, bSilent As Boolean) As Boolean
        Dim nResult As MsgBoxResult
        Dim sNativeInfo As String = String.Empty
        Try

            Dim oFolder As CSymbolListFolder = FindFolderByID(Folders, oSymbolList.FolderID)
            If oFolder Is Nothing Then Return False

            If Not bSilent Then nResult = modGeneral.NSMsgBox("Are you sure you want to delete the list named" + vbCrLf + "'" + oSymbolList.ListName + "'?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "OmniScan List Manager")

            If bSilent OrElse nResult = MsgBoxResult.Yes Then

                ' Custom groups never reach the list table: they are removed by ID and dropped
                ' from the folder.
                If oSymbolList.IsCustomGroup Then
                    modNSDataMain.goGroupsManager.RemoveGroup(oSymbolList.ListID)
                    oFolder.Lists.Remove(oSymbolList)
                    Return True
                End If

                Dim sSQL As String
                If oSymbolList.IsStatic Then
                    Dim oGroupManager As New GalteRix.CCustomGroupManager
                    ' The manager is pointed at AppPath\My Symbols plus the list name converted by
                    ' SymbolToFile, which is where that list's groups live.
                    oGroupManager.Initialize(VTUtility80.modAppUtils.AppPath + "\My Symbols\" + CFileDatabase.SymbolToFile(oSymbolList.ListName))
                    oGroupManager.RemoveAllGroups(True)
                    oFolder.Lists.Remove(oSymbolList)
                    Return True
                End If

                If oSymbolList.IsOmniScan Then
                    ' This UPDATE has no WHERE, so it zeroes the list's column in every Symbols
                    ' row. It runs through moDBSystemLists before the row delete, whether or not
                    ' that delete then succeeds.
                    sSQL = String.Format("UPDATE [{0}] SET [{1}] = 0", msSQLSymbolsTable, oSymbolList.ListShortName)
                    moDBSystemLists.ExecuteNonQuery(sSQL)
                End If

                sSQL = String.Format("DELETE FROM [{0}] WHERE [ListID]={1}", msSQLSymbolListTable, oSymbolList.ListID)
                If UpdateDBWithListInfo(sSQL, oSymbolList.ListType) Then
                    ' The technical-scan entry and the in-memory list are dropped only after the
                    ' row delete succeeds.
                    modDataGlobal.goTechnicalScans.DeleteList(oSymbolList)
                    oFolder.Lists.Remove(oSymbolList)
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Deletes every list row with a negative ListID as a system-list update. In-memory folders and
    ''' lists are not changed.
    ''' </summary>
    Public Function DeleteCustomLists() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            Dim sSQL As String = ""

            sSQL = String.Format("DELETE FROM {0} WHERE [ListID] < 0", msSQLSymbolListTable)
            Return UpdateDBWithListInfo(sSQL, enuListType.enuSystemList)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Sets a list's analyzed flag in the profile and in memory, then rebuilds the all-analyzed
    ''' list. Returns False when there is no user database.
    ''' </summary>
    Public Function UpdateAnalyzed(oSymbolList As CSymbolList, bIsAnalyzed As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            If msUserDatabase.Length = 0 Then
                Return False
            End If

            SetProfileListAnalyzed(oSymbolList.ListID, bIsAnalyzed)
            oSymbolList.IsAnalyzed = bIsAnalyzed
            UpdateAllAnalyzedList()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub SaveAnalyzedLists()
        Dim sNativeInfo As String = String.Empty
        Dim oLists As CSymbolListCollection
        Dim oList As CSymbolList
        Dim sSQL As String
        Try

            sSQL = ""

            If msUserDatabase.Length = 0 Then Return

            'The only thing that we have to worry about for IsAnalyzed are the lists which are always analyzed
            'so we clear out the default setting and then set it for always analyzed lists and lists that were previously analyzed.
            'We need to clear the field in all cases because the default setting can be changed.
            goGlobals.gdbProfile.Execute("UPDATE " & msProfileListTable & " SET [IsAnalyzed] = 0")

            'Refresh in case they reload a profile from the same path as their current.
            mrsProfileLists.Close()
            ' The recordset is reopened as a table-type recordset with ListIdIndex as its current
            ' index.
            mrsProfileLists = goGlobals.gdbProfile.OpenRecordset(msProfileListTable, RecordsetTypeEnum.dbOpenTable)
            mrsProfileLists.Index = "ListIdIndex"

            ' The lists come from the global manager, goSymbolListManager, not from Me.
            oLists = modNSDataMain.goSymbolListManager.GetLists(True, "")

            For Each oList In oLists
                ' Every list except ID "1" and the always-analyzed ones is marked analyzed in the
                ' profile.
                If oList.ListID <> "1" AndAlso Not oList.IsAlwaysAnalyzed Then
                    SetProfileListAnalyzed(oList.ListID, True)
                End If
            Next

            UpdateAllAnalyzedList()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Renames a folder in the folder table and then in memory, returning True only when the UPDATE
    ''' succeeds. A whitespace-only name is rejected with a message, and so is a name already used
    ''' by another folder.
    ''' </summary>
    Public Function RenameFolder(oFolder As CSymbolListFolder, sNewName As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            Dim bNameSame As Boolean
            ' The comparison ignores case, so renaming "Tech" to "TECH" skips the duplicate check
            ' and just changes the casing.
            bNameSame = (String.Compare(sNewName, oFolder.FolderName, True) = 0)

            ' The trim is used only for this test, so the name is stored with any surrounding
            ' spaces it had.
            If sNewName.Trim.Length = 0 Then
                modGeneral.NSMsgBox("The OmniScan Folder name must contain one or more alphanumeric characters.", MsgBoxStyle.OkOnly, "OmniScan Folder Edit")
                Return False
            End If

            If Not bNameSame AndAlso FolderNameExists(Folders, sNewName) Then

                'Name Used - Notify
                modGeneral.NSMsgBox(VCheck.modLocalize.TL(String.Format("The folder name '{0}' has already been used.{1}{1}Please select a unique name.", sNewName, vbNewLine)), MsgBoxStyle.Exclamation, "OmniScan")

            Else
                ' Only FolderName changes; the folder ID and its lists stay as they are.
                Dim sSQL As String = String.Format("UPDATE [{0}] SET [FolderName]='{1}' WHERE [FolderID]={2}", msSQLSymbolFolderTable, VTUtility80.modDBUtils.SQLFixup(sNewName), oFolder.FolderID)
                If UpdateDBWithListInfo(sSQL, enuListType.enuSystemList) Then
                    oFolder.FolderName = sNewName
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
