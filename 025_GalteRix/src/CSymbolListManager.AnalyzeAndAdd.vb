' Builds and refreshes symbol lists and their folders for the list manager, working against DAO
' databases and the in-memory folder collection. Static lists and custom groups are filled by
' tagging FocusList rows in the profile database and, for groups, by fetching matching symbols
' through GetSymbolsDAO. Lists are recalculated only when the US stock data is newer than their
' stored LastCalculated date, and each recalculation refreshes the list with ID "1", whose SQL is
' rebuilt from the analyzed lists. New folders and lists are written to the database before they
' are returned, and most methods send exceptions through FilterNativeException and then log them.
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices

Imports VTBase80
Imports VTBase80.modApplication

Imports GalteRix.modNSDataMain

Imports VTUtility80.modUtilityMain
Imports VTUtility80.modFileAccess
Imports VTUtility80.modDBUtils
Imports VTBase80.modOTFunctions

Imports VCheck.modLocalize


Partial Public Class CSymbolListManager

#Region " ---    WHERE CLAUSE CONSTRUCTION   --- "

    ''' <summary>
    ''' Returns True only when the UPDATE runs. It returns False when the profile database or its
    ''' FocusList table is missing, or when an exception is caught and logged.
    ''' </summary>
    Public Function CopySymbolsToStaticList(ByVal oSourceList As CSymbolList, _
            ByVal oDestList As CSymbolList) As Boolean

        Dim sSQL As String
        Dim oCustomGroup As CCustomGroup = Nothing
        Dim atSymbols() As TypeSymbol = Nothing
        Dim nNumSymbols As Integer
        Dim sNative As String = String.Empty

        Try
            ' A destination that is a custom group also needs its in-memory group filled, so the
            ' group object is fetched by the destination's ListID.
            If (oDestList.IsCustomGroup = True) Then
                oCustomGroup = goGroupsManager.Groups(oDestList.ListID)
            End If

            If (goGlobals.gdbProfile Is Nothing) OrElse
                (DAOTableExists(goGlobals.gdbProfile, "FocusList") = False) Then
                Exit Function
            End If

            If Not oCustomGroup Is Nothing Then
                ' The ListID is wrapped in pipes, so list 12 matches '|12|' but not '|123|'. The
                ' asterisks are the Jet LIKE wildcards.
                sSQL = "(" & oSourceList.SQLText & ") AND NOT ([FocusList].[StaticLists]" & _
                    " LIKE '*|" & oDestList.ListID & "|*')"

                ' This select must run before the UPDATE below. After the UPDATE tags the rows,
                ' the NOT LIKE condition would exclude them, and no symbols would reach the group.
                GetSymbolsDAO(goGlobals.gdbProfile, enuSymbolType.Stock, sSQL, atSymbols, nNumSymbols)

                ' Every fetched symbol is added to the group as a stock, whatever its Type column
                ' held.
                For Each oSymbol In atSymbols
                    oCustomGroup.AddSymbol(New CNSSymbol(oSymbol.sSymbol, oSymbol.sCountry, oSymbol.sExchange, enuSymbolType.Stock))
                Next
            End If

            ' Appends the pipe-delimited ID to StaticLists for each matching symbol not yet
            ' tagged. For example, "|5|" becomes "|5||12|" when list 12 is the destination. Rows
            ' that are already tagged are left alone, so running the copy again adds no
            ' duplicates.
            sSQL = "UPDATE [FocusList] INNER JOIN [Symbols] ON [FocusList].[Symbol] = [Symbols].[Symbol]" & _
                " SET [FocusList].[StaticLists] = [FocusList].[StaticLists] & '|" & oDestList.ListID & "|'" & _
                " WHERE (" & oSourceList.SQLText & ")" & _
                " AND NOT ([FocusList].[StaticLists] LIKE '*|" & oDestList.ListID & "|*')"

            goGlobals.gdbProfile.Execute(sSQL)

            CopySymbolsToStaticList = True

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Fills atSymbols with rows from [Symbols] that match sFilter and have Status='A'. It reports
    ''' the filled count in nNumSymbols. On return the array length equals that count, unless an
    ''' exception stopped the loop.
    ''' </summary>
    <CLSCompliant(False)>
    Sub GetSymbolsDAO(ByVal oDBDAO As dao.Database, _
                        ByVal nType As enuSymbolType, _
                ByVal sFilter As String, _
                    ByRef atSymbols() As TypeSymbol, _
                    ByRef nNumSymbols As Integer)

        Dim rsSymbols As dao.Recordset
        Dim sSQL As String
        Dim sNative As String = String.Empty

        Try
            ' Both outputs are reset first, so the caller gets an empty array and a count of zero
            ' if the query fails.
            nNumSymbols = 0
            ReDim atSymbols(-1)

            If nType = enuSymbolType.Stock Then
                ' Only stock queries read the three sector columns. The loop below reads them only
                ' under the same condition.
                sSQL = "SELECT Symbol, Country, Type, Exchange, MGSECT, MG_IG2, MG_IG3"
            Else
                sSQL = "SELECT Symbol, Country, Type, Exchange"
            End If

            sSQL = sSQL & " FROM [Symbols] WHERE (" & sFilter & ") AND (Status='A')"

            rsSymbols = oDBDAO.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)

            ' The array is first sized from whatever RecordCount reports. The chunked growth below
            ' handles a smaller figure. For example, a count of 0 gives an empty array, the first
            ' row grows it to 2049 slots, and after three rows the trim leaves 3 elements.
            ReDim atSymbols(rsSymbols.RecordCount - 1)
            Do While Not rsSymbols.EOF
                If (nNumSymbols >= atSymbols.Length) Then
                    'add another chunk of symbols.
                    ReDim Preserve atSymbols(nNumSymbols + 2048)
                End If

                atSymbols(nNumSymbols).sSymbol = rsSymbols.Fields("Symbol").Value
                atSymbols(nNumSymbols).sCountry = rsSymbols.Fields("Country").Value
                atSymbols(nNumSymbols).nType = rsSymbols.Fields("Type").Value
                ' A null Exchange becomes an empty string. Symbol, Country and Type are assigned
                ' without that null screening.
                atSymbols(nNumSymbols).sExchange = ScreenForNull(rsSymbols.Fields("Exchange").Value, "")

                atSymbols(nNumSymbols).sName = ""
                If (nType = enuSymbolType.Stock) Then
                    atSymbols(nNumSymbols).sSector = ScreenForNull(rsSymbols.Fields("MGSECT").Value, "")
                    ' Non-empty sector codes get an "MG" prefix, so "12" becomes "MG12". Empty
                    ' codes stay empty, and the group and subgroup fields below follow the same
                    ' rule.
                    If (atSymbols(nNumSymbols).sSector.Length > 0) Then
                        atSymbols(nNumSymbols).sSector = "MG" & atSymbols(nNumSymbols).sSector
                    End If

                    atSymbols(nNumSymbols).sGroup = ScreenForNull(rsSymbols.Fields("MG_IG2").Value, "")
                    If (atSymbols(nNumSymbols).sGroup.Length > 0) Then
                        atSymbols(nNumSymbols).sGroup = "MG" & atSymbols(nNumSymbols).sGroup
                    End If

                    atSymbols(nNumSymbols).sSubGroup = ScreenForNull(rsSymbols.Fields("MG_IG3").Value, "")
                    If (atSymbols(nNumSymbols).sSubGroup.Length > 0) Then
                        atSymbols(nNumSymbols).sSubGroup = "MG" & atSymbols(nNumSymbols).sSubGroup
                    End If
                End If

                nNumSymbols = nNumSymbols + 1
                rsSymbols.MoveNext()
            Loop

            rsSymbols.Close()

            ' Trims the spare slots left by chunked growth. With zero rows this gives an empty
            ' array.
            If atSymbols.Length <> nNumSymbols Then
                ReDim Preserve atSymbols(nNumSymbols - 1)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Sub

#End Region

#Region " Analyze Lists "
    ''' <summary>
    ''' Recalculates every list that passes both filters. It returns False only when a progress form
    ''' is given and no list qualifies. Otherwise it returns True, whatever each list's compile
    ''' result was.
    ''' </summary>
    Friend Function AnalyzeAllLists(ByVal bMarkedAnalyzeOnly As Boolean, _
            ByVal bCustomOnly As Boolean, ByVal progressForm As frmBatchDownload) As Boolean

        Dim fFullPercentage As Single
        Dim fAnalyzeListsPercentage As Single

        Dim nListCount As Integer = 0
        ' Members of the With block are used only inside the null check, so a missing form is
        ' never dereferenced.
        With progressForm
            If (Not (progressForm Is Nothing)) Then
                ' This count must use the same filters as the processing loop below, or the
                ' progress steps will not add up to 100.
                For Each oFolder As CSymbolListFolder In moSymbolListFolders
                    For Each oList As CSymbolList In oFolder.Lists
                        If (bMarkedAnalyzeOnly = False) OrElse (oList.IsAnalyzed = True) Then
                            If (bCustomOnly = False) OrElse (oList.ListType = enuListType.enuCustomList) Then
                                nListCount += 1
                            End If
                        End If
                    Next
                Next
                If (nListCount = 0) Then
                    Return False
                End If
                ' If progress form is present, update its progress for analyzed lists
                fFullPercentage = .ProgressOverall
                ' The rest of the bar is shared evenly among the lists. For example, at 40 percent
                ' with 4 lists, each list adds 15, giving 55, 70, 85 and 100 after rounding with
                ' CInt.
                fAnalyzeListsPercentage = (100 - .ProgressOverall) / nListCount
            End If


            For Each oFolder As CSymbolListFolder In moSymbolListFolders
                For Each oList As CSymbolList In oFolder.Lists
                    If (bMarkedAnalyzeOnly = False) OrElse (oList.IsAnalyzed = True) Then
                        If (bCustomOnly = False) OrElse (oList.ListType = enuListType.enuCustomList) Then
                            SetStatusMessage(progressForm, TL("Calculating %1 list...", oList.ListName))
                            ' bForce is True, so each qualifying list is recalculated even when
                            ' its LastCalculated date is current.
                            AnalyzeList(oList, True, "")
                            If (Not (progressForm Is Nothing)) Then
                                fFullPercentage += fAnalyzeListsPercentage
                                SetProgressOverall(progressForm, CInt(fFullPercentage))
                            End If
                        End If
                    End If
                Next
            Next
        End With

        'make sure the all analyzed list is up-to-date. It should be with one exception: When 
        ' an List Id of 1 who's LastCalculated date = the LastUpdate of the US data. In this case
        ' it is up-to-date, but the US data has changed so we need to make it out of date so that it
        ' will be recalculated.
        UpdateAllAnalyzedList()
        Return True
    End Function


    ''' <summary>
    ''' Convenience overload with no rule index (-1). It discards the rule-failure outputs and
    ''' returns False if an exception is logged.
    ''' </summary>
    Public Function AnalyzeList(ByVal oSymbolList As CSymbolList, ByVal bForce As Boolean, ByRef sErrors As String) As Boolean

        Dim sNative As String = String.Empty

        Try
            Return AnalyzeList(oSymbolList, bForce, sErrors, -1, False, False)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try

    End Function

    ''' <summary>
    ''' Compiles the list and, for every list except ID "1", evaluates it, stamps it and saves its
    ''' script. It returns the compile result. Evaluation runs whether or not Compile succeeded.
    ''' </summary>
    Public Function AnalyzeList(ByVal oSymbolList As CSymbolList, ByVal bForce As Boolean, ByRef sErrors As String, ByVal nCurrentRuleIndex As Integer,
                                ByRef bCurrentRuleFailed As Boolean, ByRef bSortRuleFailed As Boolean) As Boolean

        Dim dLastDBUpdate As Date
        Dim bCompile As Boolean
        Dim sNative As String = String.Empty

        Try
            ' The US stock data date is the reference for freshness and becomes the new
            ' LastCalculated value.
            dLastDBUpdate = goDBCD.LastUpdatedDate("US", enuSymbolType.Stock)

            ' Without bForce, a list whose LastCalculated date is not older than the data date is
            ' skipped and counts as a success.
            If bForce = False AndAlso CompareDates(oSymbolList.LastCalculated, dLastDBUpdate) >= 0 Then
                Return True
            End If

            bCompile = oSymbolList.Compile(sErrors, nCurrentRuleIndex, bCurrentRuleFailed, bSortRuleFailed)

            ' List "1" is the aggregate of analyzed lists. Its SQL is rebuilt by
            ' UpdateAllAnalyzedList, so it is only compiled here and never stamped.
            If oSymbolList.ListID <> "1" Then

                oSymbolList.Evaluate()

                'save lastcalculated
                SetListLastCalculated(oSymbolList, dLastDBUpdate)
                'save omniscript with new NEIDs
                UpdateOmniScript(oSymbolList)
                ' An analyzed list's change can alter the aggregate list, so the aggregate's SQL
                ' is rebuilt.
                If oSymbolList.IsAnalyzed Then
                    UpdateAllAnalyzedList()
                End If
            End If


            Return bCompile

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the SQL of list "1" from the currently analyzed lists. If that list is not found,
    ''' the property access raises an error that goes through the same exception filter.
    ''' </summary>
    Sub UpdateAllAnalyzedList()

        Dim oAllAnalyzedList As CSymbolList
        Dim sNative As String = String.Empty

        Try
            oAllAnalyzedList = FindListByID(Folders, "1")
            oAllAnalyzedList.SQLText = GetScanListsAnalyzedSQL()

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Sub


    ''' <summary>
    ''' Resets IsAnalyzed on all lists, including ones not installed, and then re-applies the flag
    ''' from the profile recordset. Lists marked always analyzed and list "1" keep their current
    ''' flag.
    ''' </summary>
    Sub SetListsAnalyzedFlag()

        Dim rs As CSymbolListCollection
        Dim oSymbolList As CSymbolList
        Dim sNative As String = String.Empty

        Try
            'We get all the lists (even those not installed) and set the IsAnalyzed flag to
            'false for all not flagged as always analyzed because we don't save this to the profile db.
            rs = GetLists(True, "")
            For Each oSymbolList In rs
                If oSymbolList.ListID <> "1" Then
                    'Do not set the analyzed flag to false if the always analyzed flag is set
                    If Not oSymbolList.IsAlwaysAnalyzed Then
                        oSymbolList.IsAnalyzed = False
                    End If
                End If
            Next

            'These are all the lists with the IsAnalyzed flag = true. This is from the profile database.
            'If it is true and the list exists then the list was analyzed the last time the profile
            'was used so mark its flag too.
            If mrsProfileLists.BOF And mrsProfileLists.EOF Then
                Exit Sub
            End If

            ' mrsProfileLists is a shared recordset whose cursor may have been moved elsewhere, so
            ' it is rewound first.
            mrsProfileLists.MoveFirst()
            Do While Not mrsProfileLists.EOF
                If CBool(mrsProfileLists.Fields("IsAnalyzed").Value) Then
                    oSymbolList = FindListByID(Folders, CStr(mrsProfileLists.Fields("ListId").Value))
                    If oSymbolList Is Nothing Then
                        'when this list is installed it will be automatically marked as analyzed
                        'because we are returning all lists, even those not installed above
                    Else
                        'we have an analyzed list so set the flag
                        oSymbolList.IsAnalyzed = True
                    End If
                End If
                mrsProfileLists.MoveNext()
            Loop

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the date on the list object and in the Lists table. When the date is unchanged, it
    ''' skips the database write.
    ''' </summary>
    Sub SetListLastCalculated(ByVal oList As CSymbolList, _
            ByVal dLastCalculated As Date)

        Dim sSQL As String
        Dim sNative As String = String.Empty

        Try
            If oList.LastCalculated = dLastCalculated Then
                Exit Sub
            End If

            oList.LastCalculated = dLastCalculated

            ' The date is formatted in US order for the Jet #...# literal. ListId is written
            ' unquoted, as a numeric column.
            sSQL = String.Format("UPDATE [Lists] SET [LastCalculated]=#{0}# WHERE [ListId]={1}", DateFormatToUS(dLastCalculated), oList.ListID)
            DAOSystemLists.Execute(sSQL)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Sub

#End Region

#Region " Folders "

    ''' <summary>
    ''' Creates a folder with a free default name and a new ID from GetNewID. The new folder is
    ''' editable, deletable and viewable. The result is Nothing if the database insert fails or an
    ''' exception is logged.
    ''' </summary>
    Public Function AddFolder(ByVal colFolders As CSymbolListFolderCollection) As CSymbolListFolder

        Dim sNative As String = String.Empty

        Try
            Return AddFolder(colFolders, FindNewFolderName(colFolders, ""), Convert.ToString(GetNewID(False, enuListType.enuCustomList)), True, True, True)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes the folder to the database first and adds it to the collection only on success. A
    ''' null collection means the manager's own Folders.
    ''' </summary>
    Private Function AddFolder(ByVal colFolders As CSymbolListFolderCollection, _
         ByVal sFolderName As String, _
         ByVal sFolderID As String, _
         ByVal bIsEditable As Boolean, _
         ByVal bIsDeletable As Boolean, _
         ByVal bIsViewable As Boolean) As CSymbolListFolder

        Dim oFolder As CSymbolListFolder

        If colFolders Is Nothing Then colFolders = Folders

        oFolder = New CSymbolListFolder(sFolderName)
        oFolder.FolderID = sFolderID
        oFolder.IsEditable = bIsEditable
        oFolder.IsDeletable = bIsDeletable
        oFolder.IsViewable = bIsViewable

        If AddFolderToDB(oFolder) Then
            ' The instance returned by the collection is the one handed back, not necessarily the
            ' one built above.
            oFolder = colFolders.AddFolder(oFolder)
            AddFolder = oFolder
        Else
            AddFolder = Nothing
        End If
    End Function

    Public Function AddFolderToDB(ByVal oFolder As CSymbolListFolder) As Boolean

        Dim sSQL As String
        Dim sNative As String = String.Empty

        Try
            ' The folder name is used for both FolderName and Description. Boolean flags are
            ' formatted as text by String.Format.
            sSQL = String.Format("INSERT INTO {0} ([FolderID],[FolderName],[IsEditable],[IsViewable],[IsDeletable],[Description]) " & _
                                "VALUES ({1},'{2}',{3},{4},{5},'{2}')",
                                msSQLSymbolFolderTable, oFolder.FolderID, SQLFixup(oFolder.FolderName), oFolder.IsEditable,
                                oFolder.IsViewable, oFolder.IsDeletable)

            ' Folder rows are written through the system-list path, whatever lists the folder will
            ' hold.
            If UpdateDBWithListInfo(sSQL, enuListType.enuSystemList) Then
                AddFolderToDB = True
            Else
                AddFolderToDB = False
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function


#End Region

#Region " Lists "

    ''' <summary>
    ''' Inserts the list row and returns the same object, or Nothing if the list's database field is
    ''' unavailable or the insert fails.
    ''' </summary>
    Public Function AddNewSymbolListToDB(ByVal oSymbolList As CSymbolList) As CSymbolList

        Dim sSQL As String = ""
        Dim sNative As String = String.Empty

        Try
            'add it to db
            If (Not IsDBFieldAvailable(oSymbolList)) Then Return Nothing

            ' ListID is used for both ListID and ParentListID, and the name also fills
            ' Description. FolderLookupID and TotalCount start at 0, and LastEdited is the current
            ' time in US date format.
            sSQL = String.Format("INSERT INTO [{0}] ([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName]," &
                                "[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed]," &
                                "[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression]," &
                                "[LastEdited],[SQLText]) VALUES " & _
                                "({1},{2},0,{1},'{3}','{3}',{4},{5},{6},{7},{8},{9}," &
                                "'{10}',0,{11},{12},#{13}#,'{14}')",
                                msSQLSymbolListTable, oSymbolList.ListID, oSymbolList.FolderID, SQLFixup(oSymbolList.ListName),
                                CInt(oSymbolList.IsEditable), CInt(oSymbolList.IsViewable), CInt(oSymbolList.IsDeletable),
                                CInt(oSymbolList.IsAnalyzed), CInt(oSymbolList.IsAlwaysAnalyzed), oSymbolList.IsQueryBased,
                                oSymbolList.BasedOn, CInt(oSymbolList.Periodicity), oSymbolList.Compression,
                                DateFormatToUS(Now), SQLFixup(oSymbolList.SQLText))

            If Not UpdateDBWithListInfo(sSQL, oSymbolList.ListType) Then Return Nothing

            ' OmniScan and pair-trader lists also get a database field of their own after the row
            ' is inserted.
            If (oSymbolList.IsOmniScan OrElse oSymbolList.IsPairTrader) Then
                AddListDBField(oSymbolList, True)
            End If

            Return oSymbolList

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Creates a list in oFolder with a unique default name and an ID chosen by type. Only types
    ''' other than custom groups and static symbol lists are saved to the database.
    ''' </summary>
    Public Function AddSymbolList(ByVal oFolder As CSymbolListFolder, ByVal nListType As enuListType, ByVal sListId As String) As CSymbolList

        Dim oList As CSymbolList
        Dim sDefaultName As String
        Dim sNative As String = String.Empty

        Try
            sDefaultName = GetDefaultListName(nListType)

            If (oFolder Is Nothing) Then Return Nothing

            'create a new list to hold our symbols.
            'the name is from the default list names collection
            oList = oFolder.Lists.AddList(New CSymbolList(FindNewListName(sDefaultName, False), oFolder.FolderID))

            If (nListType = enuListType.enuCustomGroup) Then
                ' Custom groups take the caller's ID, so it can match the group's ID held
                ' elsewhere.
                oList.ListID = sListId
            ElseIf (nListType = enuListType.enuStaticSymbolList) Then
                ' Static symbol lists take IDs from a counter that only decreases, so each call in
                ' this manager gets a new value.
                mnLastMySymbolsId = mnLastMySymbolsId - 1
                oList.ListID = mnLastMySymbolsId.ToString
            Else
                oList.ListID = Convert.ToString(GetNewID(True, nListType))
            End If

            'setup all the properties for the list
            oList.SetDefaultProperties(nListType)

            'do not add it to the db...it is not persistent.
            'we desided not to save My Symbols anymore (FY11 Dec 09)
            If (Not (nListType = enuListType.enuCustomGroup)) And (Not (nListType = enuListType.enuStaticSymbolList)) Then
                'remove this list if it fails to add it to the db
                Return AddNewSymbolListToDB(oList)
            Else
                'Just return the list oject
                Return oList
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function


    ''' <summary>
    ''' Types not listed here get an empty base name, which is handed to FindNewListName as it
    ''' stands.
    ''' </summary>
    Private Function GetDefaultListName(ByVal nListType As enuListType) As String
        Select Case nListType
            Case enuListType.enuCustomList, enuListType.enuPairTrader
                Return "New List"

            Case enuListType.enuStaticSymbolList
                Return "My Global Symbols"

            Case enuListType.enuCustomGroup
                Return "My Group"

            Case Else
                Return ""
        End Select
    End Function

#End Region

#Region " Folders "

    ''' <summary>
    ''' Returns the folder with ID "0", or Nothing during server scans. If that ID is missing, any
    ''' folder already using the reserved name is renamed out of the way before a new folder and
    ''' list are created.
    ''' </summary>
    Public Function GetMySymbolsFolder(ByVal colFolders As CSymbolListFolderCollection) As CSymbolListFolder

        Dim oFolder As CSymbolListFolder
        Dim sNative As String = String.Empty

        Try
            ' The server will never need this folder, so do not create it
            ' This may be cause by when it runs into the DCD db to install data and tries to create the Profiles folder
            If (modNSDataMain.gbServerScans) Then Return Nothing

            If colFolders Is Nothing Then colFolders = Folders

            oFolder = FindFolderByID(colFolders, "0")

            If oFolder Is Nothing Then
                'Confirm that it has not been renamed
                oFolder = FindFolderByName(colFolders, MYSYMBOLS_FOLDER_NAME)
                ' Renaming first keeps the reserved name free for the folder that
                ' CreateMySymbolsFolderAndList builds.
                If (Not (oFolder Is Nothing)) Then
                    RenameFolder(oFolder, FindNewFolderName(colFolders, MYSYMBOLS_FOLDER_NAME))
                End If

                oFolder = CreateMySymbolsFolderAndList()
            End If

            GetMySymbolsFolder = oFolder

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup, rename and create sequence as GetMySymbolsFolder, but keyed by the profile
    ''' folder's ID and name constants.
    ''' </summary>
    Public Function GetMySymbolsProfileFolder(ByVal colFolders As CSymbolListFolderCollection) As CSymbolListFolder

        Dim oFolder As CSymbolListFolder
        Dim sNative As String = String.Empty

        Try
            ' The server will never need this folder, so do not create it
            ' This may be cause by when it runs into the DCD db to install data and tries to create the Profiles folder
            If (modNSDataMain.gbServerScans) Then Return Nothing

            If (colFolders Is Nothing) Then colFolders = Folders

            oFolder = FindFolderByID(colFolders, MYSYMBOLS_PROFILE_FOLDER_ID)

            If (oFolder Is Nothing) Then
                'Confirm that it has not been renamed
                oFolder = FindFolderByName(colFolders, MYSYMBOLS_PROFILE_FOLDER_NAME)
                If (Not (oFolder Is Nothing)) Then
                    RenameFolder(oFolder, FindNewFolderName(colFolders, MYSYMBOLS_PROFILE_FOLDER_NAME))
                End If

                oFolder = CreateMySymbolsProfileFolderAndList()
            End If

            GetMySymbolsProfileFolder = oFolder

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup, rename and create sequence for the custom groups folder. Unlike the two folders
    ''' above, it is not skipped during server scans. The function name serves as the result
    ''' variable, so a logged exception returns whatever was assigned last.
    ''' </summary>
    Public Function GetMyGroupsFolder(ByVal colFolders As CSymbolListFolderCollection) As CSymbolListFolder

        Dim sNative As String = String.Empty

        Try
            If colFolders Is Nothing Then colFolders = Folders

            GetMyGroupsFolder = FindFolderByID(colFolders, MYGROUPS_FOLDER_ID)
            If GetMyGroupsFolder Is Nothing Then
                'Confirm that it has not been renamed
                GetMyGroupsFolder = FindFolderByName(colFolders, MYGROUPS_FOLDER_NAME)
                If (Not (GetMyGroupsFolder Is Nothing)) Then
                    RenameFolder(GetMyGroupsFolder, FindNewFolderName(colFolders, MYGROUPS_FOLDER_NAME))
                End If

                GetMyGroupsFolder = CreateMyCustomGroupsFolder()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function



#End Region

End Class
