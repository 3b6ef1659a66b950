' Builds SQL filter text from the symbol lists that are marked as analyzed, keeps a per-profile
' table that records which lists are analyzed, adds and drops the per-list columns of the Symbols
' table, and converts lists to and from OmniScript XML. The SQL builders read list flags from
' Folders and return OR-joined parenthesized fragments. The profile methods share the
' mrsProfileLists recordset: OpenProfileDatabase opens it, Set/GetProfileListAnalyzed seek in it,
' CleanupProfileLists prunes it and CloseProfileDatabase releases it. CleanupListFields plans the
' column changes that AddRemoveFields then applies. LoadOmniScript clears a list's rule
' collections before it calls the criteria and sort loaders.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports VTUtility80

Partial Public Class CSymbolListManager


#Region "Public"
    ''' <summary>
    ''' Skips list "1", lists with blank SQL, and lists that are always analyzed, custom groups or
    ''' static. Industry lists are grouped by FolderLookupID into three IN clauses, and every other
    ''' list adds its own SQLText. For example, lookups 3, 45 and 120 give "( MGSECT IN (3) ) OR (
    ''' MG_IG2 IN (45) ) OR ( MG_IG3 IN (120) )".
    ''' </summary>
    Public Function GetScanListsAnalyzedSQL() As String
        ' Declared outside the Try so that the Catch filter and the log call can read it; nothing
        ' here assigns it, so it stays empty.
        Dim sAPICall As String = String.Empty ' DR 20535
        Try

            Dim sCustomFilter As String

            Dim ListCol As CSymbolListCollection
            Dim symbolList As CSymbolList
            Dim sIndSectorMarketGroupCodes As String
            Dim sIndIndustryGroupCodes As String
            Dim sIndSubgroupCodes As String

            sCustomFilter = String.Empty
            sIndSectorMarketGroupCodes = String.Empty
            sIndIndustryGroupCodes = String.Empty
            sIndSubgroupCodes = String.Empty

            ListCol = GetLists(True, "")

            For Each symbolList In ListCol
                If symbolList.ListID <> "1" AndAlso symbolList.SQLText.Trim() <> "" Then
                    If Not symbolList.IsAlwaysAnalyzed AndAlso Not symbolList.IsCustomGroup AndAlso Not symbolList.IsStatic Then
                        If symbolList.IsIndustryGroup Then
                            ' The first true Case wins, so the order of the range checks matters:
                            ' below 10 is a sector, 10 to 99 a group and 100 to 999 a subgroup.
                            ' Lookups of 1000 or more match no Case and are left out of the
                            ' filter.
                            Select Case True
                                Case CInt(symbolList.FolderLookupID) < 10
                                    ' This is an Industry Sector
                                    sIndSectorMarketGroupCodes = sIndSectorMarketGroupCodes & CStr(IIf(sIndSectorMarketGroupCodes.Length = 0, "", ",")) & symbolList.FolderLookupID
                                Case CInt(symbolList.FolderLookupID) < 100
                                    ' This is an Industry Group
                                    sIndIndustryGroupCodes = sIndIndustryGroupCodes & CStr(IIf(sIndIndustryGroupCodes.Length = 0, "", ",")) & symbolList.FolderLookupID
                                Case CInt(symbolList.FolderLookupID) < 1000
                                    ' This is an Industry SubGroup
                                    sIndSubgroupCodes = sIndSubgroupCodes & CStr(IIf(sIndSubgroupCodes.Length = 0, "", ",")) & symbolList.FolderLookupID
                            End Select
                        Else
                            ' Every fragment ends with " OR ", so the separator has to be trimmed
                            ' only once, after the loop.
                            sCustomFilter = sCustomFilter & "( " & symbolList.SQLText & " ) OR "
                        End If
                    End If

                End If
            Next symbolList

            ' The industry IN clauses come after all the per-list fragments, and each ends with
            ' the same " OR " suffix.
            If sIndSectorMarketGroupCodes.Length > 0 Then
                sCustomFilter = sCustomFilter & "( MGSECT IN (" & sIndSectorMarketGroupCodes & ") ) OR "
            End If

            If sIndIndustryGroupCodes.Length > 0 Then
                sCustomFilter = sCustomFilter & "( MG_IG2 IN (" & sIndIndustryGroupCodes & ") ) OR "
            End If

            If sIndSubgroupCodes.Length > 0 Then
                sCustomFilter = sCustomFilter & "( MG_IG3 IN (" & sIndSubgroupCodes & ") ) OR "
            End If

            If sCustomFilter.Length > 0 Then
                ' Cuts the last four characters, which are always the trailing " OR ". For
                ' example, "( A ) OR ( B ) OR " becomes "( A ) OR ( B )".
                sCustomFilter = sCustomFilter.Remove(sCustomFilter.Length - 4, 4)
            End If

            Return sCustomFilter
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sAPICall)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sAPICall, False)
        End Try
    End Function

    <CLSCompliant(False)> _
    Public Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
        Dim sAPICall As String = String.Empty ' DR 20535
        Try
            Dim rsProfileLists As dao.Recordset
            Dim sSQL As String
            Dim symbolList As CSymbolList
            Dim sCustomFilter As String

            ' msProfileListTable is the table that OpenProfileDatabase creates or upgrades.
            sSQL = String.Format("SELECT * FROM {0} WHERE [IsAnalyzed] <> 0", msProfileListTable)
            rsProfileLists = dbProfile.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly)

            ' BOF and EOF both being true means the query returned no rows, so an empty string is
            ' returned with no filter.
            If (rsProfileLists.BOF And rsProfileLists.EOF) Then
                rsProfileLists.Close()
                Return ""
            End If

            ' Build query filter.
            sCustomFilter = ""
            While Not rsProfileLists.EOF

                ' A profile row whose list no longer exists in Folders resolves to Nothing and is
                ' skipped.
                symbolList = FindListByID(Me.Folders, CStr(rsProfileLists.Fields("ListId").Value))
                If Not symbolList Is Nothing Then
                    If symbolList.ListID <> "1" AndAlso symbolList.SQLText.Trim() <> "" Then
                        If Not symbolList.IsAlwaysAnalyzed AndAlso Not symbolList.IsCustomGroup AndAlso Not symbolList.IsStatic Then
                            sCustomFilter = sCustomFilter & "( " & symbolList.SQLText & " ) OR "
                        End If
                    End If
                End If

                ' The recordset is forward-only, so this is a single pass that cannot be rewound.
                rsProfileLists.MoveNext()
            End While
            rsProfileLists.Close()

            If sCustomFilter.Length > 0 Then
                ' This removes the trailing " OR " in the same way as the parameterless overload.
                sCustomFilter = sCustomFilter.Remove(sCustomFilter.Length - 4, 4)
            End If

            Return sCustomFilter
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sAPICall)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sAPICall, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string unless goSecurity.AuthorizedGroupTrader is set. Only the lists in
    ''' the folder from GetMyGroupsFolder are scanned, and each must be a custom group, be analyzed
    ''' and have non-blank SQL.
    ''' </summary>
    Public Function GetCustomGroupsAnalyzedSQL() As String
        Dim sAPICall As String = String.Empty ' DR 20535
        Try
            Dim Folder As CSymbolListFolder
            Dim symbolList As CSymbolList
            Dim sCustomFilter As String = ""

            If Not goSecurity.AuthorizedGroupTrader Then
                Return ""
            End If
            Folder = GetMyGroupsFolder(Me.Folders)

            For Each symbolList In Folder.Lists
                If Not symbolList Is Nothing AndAlso _
                    symbolList.IsCustomGroup AndAlso _
                    symbolList.IsAnalyzed AndAlso _
                    symbolList.SQLText.Trim() <> "" Then
                    ' The separator goes before every fragment after the first, so no trimming is
                    ' needed. For example, lists A and B give "( A ) OR ( B )".
                    If sCustomFilter.Length > 0 Then sCustomFilter &= " OR "
                    sCustomFilter &= "( " & symbolList.SQLText & " )"
                End If
            Next symbolList

            Return sCustomFilter
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sAPICall)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sAPICall, False)
        End Try
    End Function

    ''' <summary>
    ''' Looks up list "2" anywhere in Folders and wraps its SQLText in parentheses. Unlike the other
    ''' builders, it does not check IsAnalyzed or blank SQL.
    ''' </summary>
    Public Function GetPositionsListsAnalyzedSQL() As String
        Dim sAPICall As String = String.Empty ' DR 20535
        Try
            Dim CurrentPositionsList As GalteRix.CSymbolList
            Dim sPositionsLists As String

            sPositionsLists = ""
            CurrentPositionsList = FindListByID(Me.Folders, "2")

            If Not CurrentPositionsList Is Nothing Then
                sPositionsLists = sPositionsLists & "( " & CurrentPositionsList.SQLText & " )"
            End If

            Return sPositionsLists
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sAPICall)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sAPICall, False)
        End Try
    End Function


    ''' <summary>
    ''' Scans only the folder from GetMySymbolsFolder and keeps lists that are static, analyzed and
    ''' have non-blank SQL. Fragments are joined the same way as in GetCustomGroupsAnalyzedSQL.
    ''' </summary>
    Public Function GetStaticListsAnalyzedSQL() As String
        Dim Folder As CSymbolListFolder
        Dim symbolList As CSymbolList
        Dim sSymbolLists As String
        Dim sAPICall As String = String.Empty ' DR 20535

        Try
            Folder = GetMySymbolsFolder(Me.Folders)

            sSymbolLists = ""
            For Each symbolList In Folder.Lists
                If Not symbolList Is Nothing AndAlso _
                    symbolList.IsStatic AndAlso _
                    symbolList.IsAnalyzed AndAlso _
                    symbolList.SQLText.Trim() <> "" Then
                    If sSymbolLists.Length > 0 Then sSymbolLists &= " OR "
                    sSymbolLists &= "( " & symbolList.SQLText & " )"
                End If
            Next symbolList

            Return sSymbolLists
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sAPICall)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sAPICall, False)
        End Try
    End Function
#End Region

#Region "Private"

    ''' <summary>
    ''' Compares every column of the Symbols table against the Lists table. It queues columns for
    ''' lists that no longer exist for deletion and plans new LIST_U columns numbered above the
    ''' highest surviving one. Both collections are replaced with new ones, and the result is True
    ''' when either holds names.
    ''' </summary>
    Private Function CleanupListFields(ByRef colAddFields As System.Collections.Specialized.StringCollection, _
                                            ByRef colDelFields As System.Collections.Specialized.StringCollection) As Boolean
        Dim idx As Integer
        ' Delete unreferenced custom fields, and recalculate number of new fields allowed
        Dim tblSchema As System.Data.DataTable
        Dim iNewFields As Integer
        ' These are OLE DB Columns schema restrictions in the order catalog, schema, table and
        ' column, so only the columns of the Symbols table are returned.
        Dim restrictions() As Object = _
            {Nothing, Nothing, "Symbols", Nothing}
        Dim iMaxListNum As Integer = 0
        Dim sField As String
        Dim sSuffix As String
        Dim iListNum As Integer
        Dim o As Object
        Dim row As System.Data.DataRow
        Dim sSQL As String

        colDelFields = New System.Collections.Specialized.StringCollection
        colAddFields = New System.Collections.Specialized.StringCollection

        tblSchema = DBSystemLists.Connection.GetOleDbSchemaTable( _
            System.Data.OleDb.OleDbSchemaGuid.Columns, restrictions)

        For Each row In tblSchema.Rows
            sField = CType(row.Item("COLUMN_NAME"), String)
            ' This test must come before the LIST_ test because every LIST_U name also starts with
            ' LIST_. For example, "LIST_U12" yields list ID "-12" and number 12, while "LIST_37"
            ' yields list ID "37" and number 0.
            If String.Compare(sField, 0, "LIST_U", 0, 6, True) = 0 Then
                sSuffix = sField.Substring(6)
                iListNum = Integer.Parse(sSuffix)
                sSuffix = "-" & sSuffix
            ElseIf String.Compare(sField, 0, "LIST_", 0, 5, True) = 0 Then
                sSuffix = sField.Substring(5)
                iListNum = 0
            Else
                sSuffix = ""
            End If

            ' An empty suffix means the column is not a list column, so it is neither deleted nor
            ' counted.
            If sSuffix.Length <> 0 Then
                sSQL = "SELECT [ListId] FROM [Lists] WHERE [ListId] = " & SQLFixup(sSuffix)
                o = DBSystemLists.ExecuteScalar(sSQL)
                If o Is Nothing OrElse IsDBNull(o) Then
                    colDelFields.Add(sField)
                ElseIf iListNum > 0 AndAlso iListNum > iMaxListNum Then
                    iMaxListNum = iListNum
                End If
            End If
        Next

        ' The free slots are MAX_ACCESS_FIELDS minus the columns that remain after the queued
        ' drops.
        iNewFields = MAX_ACCESS_FIELDS - (tblSchema.Rows.Count - colDelFields.Count)
        If iNewFields > 0 Then
            ' Five slots are held back, and at most eleven names are planned. With 8 free slots,
            ' idx runs from 0 to 3; with 20 free slots, from 0 to 10. With 1 to 4 free slots the
            ' upper bound is negative and nothing is added.
            For idx = 0 To Math.Min(iNewFields - 5, 10)
                sField = "LIST_U" & (iMaxListNum + idx + 1).ToString
                ' A planned name that is already queued for deletion is kept as it is, rather than
                ' dropped and then recreated. For example, with iMaxListNum 12, an orphaned
                ' LIST_U13 leaves the delete list.
                If colDelFields.Contains(sField) Then
                    colDelFields.Remove(sField)
                Else
                    colAddFields.Add(sField)
                End If
            Next
        End If
        tblSchema.Dispose()

        ' True tells the caller that AddRemoveFields has work to do.
        CleanupListFields = (colAddFields.Count > 0 OrElse colDelFields.Count > 0)
    End Function

    Private Sub AddRemoveFields(ByVal colAddFields As System.Collections.Specialized.StringCollection, _
                                            ByVal colDelFields As System.Collections.Specialized.StringCollection)
        ' Records whether an error was already pending on entry, so that the reset below clears
        ' only an error raised inside this method.
        Dim bErrOccurred As Boolean = VTBase80.modOTError.ErrorOccurred()
        Dim sFieldName As String
        Dim sSQL As String


        Try
            ' The "US" database is released for the schema changes, and the outer Finally
            ' reacquires it even when a step fails.
            ReleaseDatabase("US", VTBase80.enuSymbolType.en_US, False)
            Try
                ' Now drop the unreferenced fields, if any
                For Each sFieldName In colDelFields
                    sSQL = "ALTER TABLE [Symbols] DROP " & SQLFixup(sFieldName)
                    DBSystemLists.ExecuteNonQuery(sSQL)
                Next

                ' Close connection and compact database
                ReleaseDatabaseObjects()
                Try
                    goDBCD.CompactDatabase("US", VTBase80.enuSymbolType.en_US)
                Finally
                    OpenDatabaseObjects()
                End Try

                ' And add new fields, if any
                For Each sFieldName In colAddFields
                    AddListDBField(sFieldName, True)
                Next
            Finally
                AcquireDatabase("US", VTBase80.enuSymbolType.en_US, False)
            End Try
        Catch ex As System.Data.OleDb.OleDbException
            ' An OleDb failure with no error entries, or with any native code other than
            ' table-locked or too-many-fields, is wrapped and rethrown. Too-many-fields is logged
            ' with advice to delete lists, and table-locked is ignored.
            If ex.Errors.Count = 0 OrElse _
                    (ex.Errors(0).NativeError <> TABLE_LOCKED_ERROR AndAlso ex.Errors(0).NativeError <> TOO_MANY_FIELDS_ERROR) Then
                Throw New Exception("AddRemoveFields failed. OleDb Error Code=" & _
                    CStr(ex.ErrorCode), ex)
            ElseIf ex.Errors.Count > 0 AndAlso ex.Errors(0).NativeError = TOO_MANY_FIELDS_ERROR Then
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description & vbNewLine & "You may have reached the maximum number of custom lists you can create." & vbNewLine & _
                                                                       "Pease delete some custom lists, in order to get rid of the error.", True)
            End If
            ' This reset is reached only for the two tolerated codes, because the rethrow leaves
            ' the method first.
            If Not bErrOccurred Then
                VTBase80.modOTError.ResetError()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the My Symbols folder only when AddProfileListsTable reports True. The scans control
    ''' is refreshed only when it exists and the load reported True.
    ''' </summary>
    Private Sub LoadProfileStaticLists()
        If AddProfileListsTable() Then
            ClearMySymbolsFolder()
            If LoadMySymbolsLists(GetMySymbolsFolder(Me.Folders)) Then
                If Not gctlOmniScans Is Nothing Then
                    gctlOmniScans.ReloadMySymbols()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when there is no user database or no rows. Otherwise it deletes each row that
    ''' is not analyzed or whose list is gone, and returns True if any row was deleted.
    ''' </summary>
    Private Function CleanupProfileLists() As Boolean
        ' Update the profile in case a list was deleted

        If msUserDatabase.Length = 0 Then
            Return False
        ElseIf mrsProfileLists.BOF And mrsProfileLists.EOF Then
            Return False
        Else
            Dim bChanged As Boolean

            ' Seek calls elsewhere can leave the cursor anywhere, so the walk restarts from the
            ' first row.
            mrsProfileLists.MoveFirst()
            While Not mrsProfileLists.EOF
                If Not CBool(mrsProfileLists.Fields("IsAnalyzed").Value) OrElse _
                    FindListByID(Me.Folders, CStr(mrsProfileLists.Fields("ListId").Value)) Is Nothing Then
                    ' A deleted DAO row remains current until the MoveNext below moves off it.
                    mrsProfileLists.Delete()
                    bChanged = True
                End If

                mrsProfileLists.MoveNext()
            End While

            Return bChanged
        End If
    End Function


    ''' <summary>
    ''' Creates the profile table with ListId, IsAnalyzed and IsEnabled and the ListIdIndex index,
    ''' or adds IsEnabled and the index to an existing table that lacks them. It then opens the
    ''' recordset that the Seek-based methods use.
    ''' </summary>
    Private Sub OpenProfileDatabase()
        Dim tdf As dao.TableDef

        If Not DAOTableExists(modUtilityMain.goGlobals.gdbProfile, msProfileListTable) Then
            'Create the new table
            'DAO does not use Variant fields
            tdf = New dao.TableDef
            tdf.Name = msProfileListTable
            DAOCreateField(tdf, "ListId", dao.DataTypeEnum.dbText, 255, False, Nothing)
            DAOCreateField(tdf, "IsAnalyzed", dao.DataTypeEnum.dbBoolean, 0, True, True)
            DAOCreateField(tdf, "IsEnabled", dao.DataTypeEnum.dbBoolean, 0, True, True)
            ' The table must be appended before the index can be created on it in the next step.
            modUtilityMain.goGlobals.gdbProfile.TableDefs.Append(tdf)
            DAOCreateIndex(modUtilityMain.goGlobals.gdbProfile, "ListIdIndex", msProfileListTable, "ListId", True, False, True, False)
        Else
            'Check for missing fields/indexes
            tdf = modUtilityMain.goGlobals.gdbProfile.TableDefs.Item(msProfileListTable)
            If Not DAOFieldExists(tdf, "IsEnabled") Then DAOCreateField(tdf, "IsEnabled", dao.DataTypeEnum.dbBoolean, 0, True, True)
            If Not DAOIndexExists(tdf, "ListIdIndex") Then DAOCreateIndex(modUtilityMain.goGlobals.gdbProfile, "ListIdIndex", msProfileListTable, "ListId", True, False, True, False)
        End If

        'Open the recordset used to save which lists are analyzed
        mrsProfileLists = modUtilityMain.goGlobals.gdbProfile.OpenRecordset(msProfileListTable, dao.RecordsetTypeEnum.dbOpenTable)
        ' DAO Seek works only on a table-type recordset with an Index set, so
        ' Set/GetProfileListAnalyzed depend on this line.
        mrsProfileLists.Index = "ListIdIndex"
    End Sub

    Private Sub CloseProfileDatabase()
        ' The Nothing check makes repeated calls harmless, and clearing the field marks the
        ' recordset as closed.
        If Not mrsProfileLists Is Nothing Then
            mrsProfileLists.Close()
            mrsProfileLists = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns True in every path. It writes nothing when there is no user database or when the
    ''' stored flag already matches.
    ''' </summary>
    Private Function SetProfileListAnalyzed(ByVal sListId As String, _
                                        ByVal bIsAnalyzed As Boolean) As Boolean
        If msUserDatabase.Length = 0 Then
            Return True

        Else
            mrsProfileLists.Seek("=", sListId)

            If mrsProfileLists.NoMatch Then
                ' A missing row is created with its key here, and the shared assignment and Update
                ' below complete it.
                mrsProfileLists.AddNew()
                mrsProfileLists.Fields("ListId").Value = sListId

            ElseIf CBool(mrsProfileLists.Fields("IsAnalyzed").Value) = bIsAnalyzed Then
                Return True

            Else
                mrsProfileLists.Edit()
            End If

            mrsProfileLists.Fields("IsAnalyzed").Value = bIsAnalyzed
            ' This single Update commits both the AddNew path and the Edit path.
            mrsProfileLists.Update(dao.UpdateCriteriaEnum.dbCriteriaKey, False)

            Return True
        End If
    End Function

    ''' <summary>
    ''' False covers three cases: no user database, no row for the ID, and a stored flag of False.
    ''' </summary>
    Private Function GetProfileListAnalyzed(ByVal sListId As String) As Boolean
        If msUserDatabase.Length = 0 Then
            Return False
        Else
            mrsProfileLists.Seek("=", sListId)

            If mrsProfileLists.NoMatch Then Return False
            Return CBool(mrsProfileLists.Fields("IsAnalyzed").Value)
        End If
    End Function


#End Region
    Public Function UpdateOmniScript(ByVal oSymbolList As CSymbolList) As Boolean
        Dim sAPICall As String = String.Empty ' DR 20535
        Try
            Dim sSQL As String

            ' The in-memory Script is replaced before the database write, so it holds the new text
            ' even if the update fails.
            oSymbolList.Script = CreateOmniScript(oSymbolList, True)
            ' The date is formatted for the US and placed inside # delimiters as an Access date
            ' literal. ListID is inserted without quotes.
            sSQL = String.Format("UPDATE [{0}] SET [Script] = '{1}', [LastEdited] = #{2}# WHERE [ListID]={3}", _
                msSQLSymbolListTable, _
                SQLFixup(oSymbolList.Script), _
                DateFormatToUS(Now()), _
                oSymbolList.ListID)
            UpdateOmniScript = UpdateDBWithListInfo(sSQL, oSymbolList.ListType)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sAPICall)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sAPICall, False)
        End Try
    End Function

    ''' <summary>
    ''' Parses only text that starts with "&lt;?xml" or "&lt;OmniScript", and any other text leaves
    ''' the list unchanged. On a successful parse, it clears the start lists and rules, reads the
    ''' root attributes with defaults, and then loads the start lists, criteria rules and sort rule.
    ''' </summary>
    Public Function LoadOmniScript(ByVal sOmniScript As String, ByVal oSymbolList As CSymbolList, ByVal bIsInitializing As Boolean) As Boolean
        Dim sAPICall As String = String.Empty ' DR 20535
        Try
            Dim xmlDoc As XmlDocument = New XmlDocument
            Dim xmlNode As XmlNode
            Dim XMLElement As XmlElement
            Dim sValue As String
            Dim sListId As String
            Dim oList As CSymbolList

            ' With no resolver, LoadXml does not fetch external resources such as DTDs referenced
            ' by the script.
            xmlDoc.XmlResolver = Nothing
            If sOmniScript.Length > 0 Then
                If sOmniScript.StartsWith("<?xml") Or sOmniScript.StartsWith("<OmniScript") Then
                    'Try parsing it.
                    Try
                        ' A parse failure is swallowed, and the InnerXml check below then skips
                        ' every change to the list.
                        xmlDoc.LoadXml(sOmniScript)
                    Catch
                        'Skip -- can't resolve
                    End Try

                    If xmlDoc.InnerXml.Length > 0 Then
                        oSymbolList.StartLists.Clear()
                        oSymbolList.StartListIDs.Clear()
                        oSymbolList.CriteriaRules.Clear()

                        xmlNode = xmlDoc.SelectSingleNode("/OmniScript")
                        sValue = GetXMLValue(xmlNode, "@updateInterval")
                        If sValue <> String.Empty Then
                            oSymbolList.UpdateInterval = StringToIntegerUS(sValue)
                        Else
                            ' When the attribute is missing, the update interval defaults to 300.
                            oSymbolList.UpdateInterval = 300
                        End If

                        sValue = GetXMLValue(xmlNode, "@updatePeriodically")
                        If sValue <> String.Empty Then
                            ' Any nonzero integer counts as True; for example, "1" gives True and
                            ' "0" gives False.
                            oSymbolList.UpdatePeriodically = StringToIntegerUS(sValue) <> 0
                        Else
                            ' When the attribute is missing, periodic updating defaults to True
                            ' only for lists whose BasedOn is "T" or "M".
                            oSymbolList.UpdatePeriodically = CBool(TIIf(oSymbolList.BasedOn = "T" Or oSymbolList.BasedOn = "M", True, False))
                        End If

                        sValue = GetXMLValue(xmlNode, "@sortOrder")
                        If sValue <> String.Empty Then
                            oSymbolList.SortOrder = sValue
                        Else
                            oSymbolList.SortOrder = "ASC"
                        End If

                        ' Only StartList elements that carry a listID attribute are visited.
                        For Each XMLElement In xmlDoc.SelectNodes("OmniScript/StartLists/StartList[@listID]")
                            sListId = GetXMLValue(XMLElement, "@listID")
                            ' During initialization only the ID strings are stored. Otherwise each
                            ' ID is resolved to a list object, and IDs not found in Folders are
                            ' dropped.
                            If bIsInitializing Then
                                oSymbolList.AddStartListID(sListId)
                            Else
                                oList = FindListByID(Me.Folders, sListId)
                                If Not oList Is Nothing Then
                                    oSymbolList.StartLists.AddList(oList)
                                End If
                            End If
                        Next

                        ' Both loaders report success, but their results are not checked here, so
                        ' a partial rule load still leaves the rules added before the failure.
                        LoadOmniScriptCriteriaRules(xmlDoc.SelectSingleNode("OmniScript/CriteriaRules"), oSymbolList, False)
                        LoadOmniScriptSortCriteria(xmlDoc.SelectSingleNode("OmniScript/SortCriterias"), oSymbolList, False)
                    End If
                End If
            End If
            xmlDoc = Nothing
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sAPICall)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sAPICall, False)
        End Try
    End Function


    ''' <summary>
    ''' A missing node returns True and leaves the rule set empty. The first element that
    ''' CreateCriteriaRuleFromXML cannot convert stops the loop and returns False, keeping the rules
    ''' already added.
    ''' </summary>
    Public Function LoadOmniScriptCriteriaRules(ByVal xmlCriteriaRulesNode As XmlNode, ByRef oSymbolList As CSymbolList, ByVal bImportingList As Boolean) As Boolean
        Dim sAPICall As String = String.Empty ' DR 20535
        Try
            Dim xmlCriteriaRuleElement As XmlElement
            Dim oCriteriaRule As CCriteriaRule

            ' A script without CriteriaRules yields an empty rule set.
            If xmlCriteriaRulesNode Is Nothing Then
                Return True
            End If

            For Each xmlCriteriaRuleElement In xmlCriteriaRulesNode.SelectNodes("CriteriaRule[@type]")
                oCriteriaRule = CreateCriteriaRuleFromXML(xmlCriteriaRuleElement, bImportingList)
                If Not oCriteriaRule Is Nothing Then
                    oSymbolList.CriteriaRules.Add(oCriteriaRule)
                Else
                    LoadOmniScriptCriteriaRules = False
                    Exit Function
                End If
            Next

            LoadOmniScriptCriteriaRules = True
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sAPICall)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sAPICall, False)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the criteria loader, this returns False when the node is missing. Only the first
    ''' CriteriaRule is used: success sets SortCriteria and returns True, and failure returns False.
    ''' </summary>
    Public Function LoadOmniScriptSortCriteria(ByVal xmlCriteriaRulesNode As XmlNode, ByRef oSymbolList As CSymbolList, ByVal bImportingList As Boolean) As Boolean
        Dim sAPICall As String = String.Empty ' DR 20535
        Try
            Dim xmlCriteriaRuleElement As XmlElement
            Dim oCriteriaRule As CCriteriaRule

            If xmlCriteriaRulesNode Is Nothing Then
                Return False
            End If

            For Each xmlCriteriaRuleElement In xmlCriteriaRulesNode.SelectNodes("CriteriaRule[@type]")
                oCriteriaRule = CreateCriteriaRuleFromXML(xmlCriteriaRuleElement, bImportingList)
                If Not oCriteriaRule Is Nothing Then
                    oSymbolList.SortCriteria = oCriteriaRule
                    Return True
                Else
                    Return False
                End If
            Next

            ' This is reached only when the node has no CriteriaRule with a type, in which case
            ' SortCriteria keeps its previous value.
            LoadOmniScriptSortCriteria = True
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sAPICall)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sAPICall, False)
        End Try
    End Function

End Class
