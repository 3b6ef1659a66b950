Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Imports ICSharpCode.SharpZipLib.Zip

Imports VTUtility80
Imports VTBase80
Imports VTBase80.mod3DFX
Imports VTBase80.modEnums
Imports GalteRix.modNSDataGlobal
Imports GalteRix.modNSDataStorage
Imports GalteRix.modNSDataMain
Imports VTVendorUtils80.modVendor_Utils


Partial Public Class CSymbolListManager


'-----------------------------------------------------------------------
'   FUNCTION:       FindFolderByID
'
'   PURPOSE:        This function returns the folder object based on the sFolderID.
'
'   INPUTS:         sFolderId - the ID of the folder to find.
'
'   RETURNED:       The first CSymbolListFolder object that matches the ID.
'-----------------------------------------------------------------------
    Public Function FindFolderByID(ByVal colFolders As CSymbolListFolderCollection, ByVal sFolderID As String) As CSymbolListFolder

        Dim oFolder As CSymbolListFolder
        Dim sEH As String = String.Empty

        Try

            ' Passing Nothing searches the manager's own Folders collection.
            If colFolders Is Nothing Then colFolders = Me.Folders
            For Each oFolder In colFolders
                If oFolder.FolderID = sFolderID Then
                    FindFolderByID = oFolder
                    Exit Function
                End If
            Next

            ' When the exception filter accepts an error, it is logged and the function also
            ' returns Nothing.
            FindFolderByID = Nothing

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

'-----------------------------------------------------------------------
'   FUNCTION:       FindFolderByName
'
'   PURPOSE:        This function returns the folder object based on the sFolderName.
'
'   INPUTS:         sFolderName - the name of the folder to find.
'
'   RETURNED:       The first CSymbolListFolder object that matches the Name.
'-----------------------------------------------------------------------
    Public Function FindFolderByName(ByVal colFolders As CSymbolListFolderCollection, ByVal sFolderName As String) As CSymbolListFolder

        Dim oFolder As CSymbolListFolder
        Dim sEH As String = String.Empty

        Try

            If colFolders Is Nothing Then colFolders = Me.Folders
            For Each oFolder In colFolders
                If oFolder.FolderName = sFolderName Then
                    FindFolderByName = oFolder
                    Exit Function
                End If
            Next

            FindFolderByName = Nothing

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

    '-----------------------------------------------------------------------
    '   FUNCTION:       FindListByID
    '
    '   PURPOSE:        This function returns the list object based on the sListID.
    '
    '   INPUTS:         sListId - the ID of the list to find.
    '
    '   DEPENDENCIES:   modNSDataStorage.IsMGSymbol()
    '
    '   RETURNED:       The first CSymbolList object that matches the ID.
    '-----------------------------------------------------------------------
    Public Function FindListByID(colFolders As CSymbolListFolderCollection, ByVal sListID As String) As CSymbolList
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim oFoundList As CSymbolList
        Dim sEH As String = String.Empty

        Try

            ' A Nothing ID returns Nothing before any folder is searched.
            If sListID Is Nothing Then
                FindListByID = Nothing
                Exit Function
            End If

            If colFolders Is Nothing Then colFolders = Me.Folders
            ' An ID that IsMGSymbol accepts loses its first two characters, so it matches the bare
            ' stored ID.
            If IsMGSymbol(sListID) Then sListID = sListID.Substring(2)

            ' The search is depth first. Each top-level list is checked, then its sub-lists,
            ' before the next top-level list.
            For Each oFolder In colFolders

                For Each oList In oFolder.Lists

                    If oList.ListID = sListID Then
                        FindListByID = oList
                        Exit Function
                    End If

                    oFoundList = oList.FindListByID(sListID)
                    If Not oFoundList Is Nothing Then
                        FindListByID = oFoundList
                        Exit Function
                    End If

                Next oList

            Next

            FindListByID = Nothing

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

    '-----------------------------------------------------------------------
    '   FUNCTION:       FindListByIDForImport
    '
    '   PURPOSE:        This function returns the list object based on the sListID, and sListName.
    '
    '   INPUTS:         sListId - the ID of the list to find.
    '
    '   DEPENDENCIES:   NONE
    '
    '   RETURNED:       The first CSymbolList object that matches the ID and name.
    '-----------------------------------------------------------------------
    Public Function FindListByIDForImport(ByVal sListID As String, ByVal sListName As String) As CSymbolList
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim oFoundList As CSymbolList
        Dim sEH As String = String.Empty

        Try

            For Each oFolder In Folders
                For Each oList In oFolder.Lists
                    ' Both the ID and the name must match. Always searches Me.Folders.
                    If (oList.ListID = sListID) And (oList.ListName = sListName) Then
                        FindListByIDForImport = oList
                        Exit Function
                    Else
                        oFoundList = oList.FindListByIDForImport(sListID, sListName)
                        If Not oFoundList Is Nothing Then
                            FindListByIDForImport = oFoundList
                            Exit Function
                        End If
                    End If
                Next oList
            Next

            FindListByIDForImport = Nothing

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

'-----------------------------------------------------------------------
'   FUNCTION:       FindListByName
'
'   PURPOSE:        This function returns the list object based on the sListName.
'
'   INPUTS:         sListName - the name of the list to find.
'
'   DEPENDENCIES:   NONE
'
'   RETURNED:       The first CSymbolList object that matches the Name.
'-----------------------------------------------------------------------
    Public Function FindListByName(ByVal sListName As String) As CSymbolList
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim oFoundList As CSymbolList
        Dim sEH As String = String.Empty

        Try

            For Each oFolder In Folders

                For Each oList In oFolder.Lists

                    ' A top-level name match wins before that list's sub-lists are searched.
                    If oList.ListName = sListName Then
                        FindListByName = oList
                        Exit Function
                    Else
                        oFoundList = oList.FindListByName(sListName)
                        If Not oFoundList Is Nothing Then
                            FindListByName = oFoundList
                            Exit Function
                        End If
                    End If

                Next oList

            Next

            FindListByName = Nothing

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

'-----------------------------------------------------------------------
'   FUNCTION:       FindNewListName
'
'   PURPOSE:        This function returns a list name based on the passed default name for
'                       a list that is not currently in use.
'
'   INPUTS:         sDefaultName - the name of the list to find.
'
'   DEPENDENCIES:   NONE
'
'   RETURNED:       If the 'unaltered' default name is available it is returned.
'                       Otherwise the default name is appended with an incrementing number
'                       and checked for availability.  This process is repeated until
'                       an available name is found which is returned.
'-----------------------------------------------------------------------
    Public Function FindNewListName(ByVal sDefaultName As String, ByVal bForCopy As Boolean) As String

        Dim iUniquifier As Int32
        Dim sNewListName As String
        Dim sFormat As String
        Dim bFoundDupe As Boolean
        Dim sEH As String = String.Empty

        Try

            iUniquifier = 1
            sNewListName = sDefaultName
            bFoundDupe = False

            ' {0} is the default name and {1} is the counter.
            sFormat = IIf(bForCopy, "Copy ({1}) of {0}", "{0} ({1})")

            'If copying start with default of "copy of {name}" first and if 
            'that is not found then start with "copy ({##}) of {name}"
            If bForCopy Then
                sNewListName = String.Format("Copy of {0}", sNewListName)
                If Not ListNameExists(sNewListName) Then
                    FindNewListName = sNewListName
                    Exit Function
                End If
            End If

            ' In copy mode this loop starts from the taken "Copy of X", so the first numbered try
            ' is "Copy (2) of X". Otherwise X is returned as is when free, then "X (2)", "X (3)"
            ' and so on.
            While ListNameExists(sNewListName)
                iUniquifier = iUniquifier + 1
                sNewListName = String.Format(sFormat, sDefaultName, iUniquifier)
            End While

            FindNewListName = sNewListName

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

'-----------------------------------------------------------------------
'   FUNCTION:       ListNameExists
'
'   PURPOSE:           This function determines whether a list name exists.
'
'   INPUTS:         sListName - the name of the list to find.
'
'   DEPENDENCIES:    NONE
'
'   RETURNED:       True - exists; False - not exist
'-----------------------------------------------------------------------
Public Function ListNameExists(ByVal sListName As String) As Boolean

    Dim oFolder As CSymbolListFolder
    Dim oList As CSymbolList
    Dim sShortListName As String
    Dim sEH As String = String.Empty

    Try

        sShortListName = CSymbolList.ListFileName(sListName)

        For Each oFolder In Folders

            For Each oList In oFolder.Lists
                ' The match ignores case, and both the list name and its derived file name must
                ' match. Only lists directly in each folder are checked; nested lists are not
                ' searched.
                If String.Compare(oList.ListName, sListName, True) = 0 AndAlso String.Compare(oList.ListFileName, sShortListName, True) = 0 Then
                    ListNameExists = True
                    Exit Function
                End If
            Next

        Next

        ListNameExists = False

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

    End Try

End Function

    '-----------------------------------------------------------------------
    '   FUNCTION:       FindNewFolderName
    '
    '   PURPOSE:        This function returns a folder name based on the passed default name
    '                      for a folder name that is not currently in use.
    '
    '   INPUTS:         sDefaultFolderName - the name of the folder to find.
    '
    '   RETURNED:       If the 'unaltered' default folder name is available it is used.
    '                       Otherwise sDefaultFolderName is appended with an incrementing
    '                       number and checked for availability.  This process is repeated until
    '                       an available name is found which is returned.
    '-----------------------------------------------------------------------
    Public Function FindNewFolderName(ByVal colFolders As CSymbolListFolderCollection, ByVal sDefaultFolderName As String) As String

        Dim iUniquifier As Int32
        Dim sFolderName As String
        Dim sEH As String = String.Empty

        Try

            iUniquifier = 0
            If colFolders Is Nothing Then colFolders = Me.Folders

            ' TFS 9308 - Add a default name to be consistent with the browsers.
            If sDefaultFolderName.Trim.Length = 0 Then
                sDefaultFolderName = "New Folder"
            End If

            sFolderName = sDefaultFolderName

            ' The counter starts at 0 here, so the first numbered folder is "Name (1)". List names
            ' start their numbering at 2.
            While FolderNameExists(colFolders, sFolderName)
                iUniquifier += 1
                sFolderName = String.Format("{0} ({1})", sDefaultFolderName, iUniquifier)
            End While

            FindNewFolderName = sFolderName

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

'-----------------------------------------------------------------------
'   FUNCTION:       FolderNameExists
'
'   PURPOSE: This function determines whether a folder name exists or not.
'
'   INPUTS: sFolderName - the name of the folder to find.
'
'   RETURNED: If the folder name is already in use, the function returns "true".
'-----------------------------------------------------------------------
    Public Function FolderNameExists(ByVal colFolders As CSymbolListFolderCollection, ByVal sFolderName As String) As Boolean

        Dim oFolder As CSymbolListFolder
        Dim sEH As String = String.Empty

        Try

            If colFolders Is Nothing Then colFolders = Me.Folders
            For Each oFolder In colFolders
                If oFolder.FolderName = sFolderName Then
                    FolderNameExists = True
                    Exit Function
                End If
            Next

            FolderNameExists = False

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

'-----------------------------------------------------------------------
'   FUNCTION:       GetFieldDataPoints
'
'   PURPOSE:  This function will get the data points for a field short name.
'
'   INPUTS: ADatapoints - an array to receive the data points.
'               sFieldShortName - the name of the field to get the data points for.
'
'   RETURNED: True - if successful.
'-----------------------------------------------------------------------
    Public Function GetFieldDataPoints(ByRef adDataPoints() As Double, ByVal sFieldShortName As String) As Boolean

        Dim uFields() As TypeOmniField
        Dim iIndex As Int32
        Dim sEH As String = String.Empty

        Try

            goFundamentalScans.GetFields(uFields)

            For iIndex = 0 To uFields.Length - 1
                ' The two-argument String.Compare matches case-sensitively. On no match,
                ' adDataPoints is left as passed and False is returned.
                If String.Compare(uFields(iIndex).sAbbreviation, sFieldShortName) = 0 Then
                    adDataPoints = uFields(iIndex).adPointValues
                    GetFieldDataPoints = True
                    Exit Function
                End If
            Next iIndex

            GetFieldDataPoints = False

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

'-----------------------------------------------------------------------
'   FUNCTION:       GetDataPointValue
'
'   PURPOSE:  This function will get the value of a current decimal value
'               from it's position and the data points associated with it
'
'   INPUTS: ADatapoints - an array containing the data.
'               decValue - the value to match in the data points
'
'   RETURNED: the data point value (interpolated for a fractional position),
'               rounded to 3 decimals.
'-----------------------------------------------------------------------
    Public Function GetDataPointValue(ByVal adDataPoints() As Double, ByVal decValue As Decimal) As Double

        Dim iPoint As Int32
        Dim decFraction As Decimal
        Dim dblBaseValue As Double
        Dim dBlendedValue As Double
        Dim sEH As String = String.Empty

        Try

            If decValue < 0 Then
                decValue = 0
            ElseIf decValue > 100 Then
                decValue = 100
            End If

            ' Fix truncates toward zero, so 2.25 gives point 2 and fraction 0.25. Both values are
            ' taken from decValue after the 0 to 100 bounds above are applied.
            iPoint = Fix(decValue)
            decFraction = decValue - Fix(decValue)

            ' A fractional position reads adDataPoints(iPoint + 1), so the array must hold one
            ' point past the truncated index.
            If decFraction > 0 Then
                dblBaseValue = adDataPoints(iPoint)
                dBlendedValue = adDataPoints(iPoint + 1)
                ' The result moves from the base point toward the next point by the fraction. For
                ' example, points(2) = 10 and points(3) = 14 with value 2.25 give 10 + 4 * 0.25 =
                ' 11.
                dblBaseValue = dblBaseValue + ((dBlendedValue - dblBaseValue) * decFraction)
                GetDataPointValue = Math.Round(dblBaseValue, 3)
            Else
                GetDataPointValue = Math.Round(adDataPoints(iPoint), 3)
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

    Public Function IsDBFieldAvailable(ByVal oList As CSymbolList) As Boolean
        Dim sEH As String = String.Empty

        Try
            ' A column that already exists is always reported as available.
            If DBSystemLists.FieldExists("Symbols", oList.ListShortName) = False Then
                Dim iFields As Int32 = DBSystemLists.GetFieldCount("Symbols")
                ' A new column is allowed only while the current count is known (not -1) and below
                ' MAX_ACCESS_FIELDS. That leaves room for one more column under the Access column
                ' limit.
                If iFields > -1 AndAlso iFields < MAX_ACCESS_FIELDS Then
                    Return True
                Else
                    'Access 2000 only has a limit of MAX_ACCESS_FIELDS fields.
                    'TFS 3797
                    Return False
                End If
            End If

            Return True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)

        End Try

    End Function

    Friend Sub AddListDBField(ByVal oList As CSymbolList, ByVal bResetValues As Boolean)
        ' The column is added only when missing. New rows and existing rows read 0 through the
        ' DEFAULT clause.
        If DBSystemLists.FieldExists("Symbols", oList.ListShortName) = False Then
            'close currently-open light symbols db connections
            ReleaseDatabase("US", enuSymbolType.Stock, False)
            Dim sSQL As String
            ' The Finally reopens the databases even when the ALTER throws. Exceptions are not
            ' caught here and reach the caller.
            Try
                sSQL = "ALTER TABLE [Symbols] ADD [" & SQLFixup(oList.ListShortName) & "] INTEGER DEFAULT 0"
                DBSystemLists.ExecuteNonQuery(sSQL)
            Finally
                'reopen light symbols db connections
                AcquireDatabase("US", enuSymbolType.Stock, False)
            End Try
        End If
        ' The reset runs whether or not the column was just created, setting every symbol row to 0
        ' for this list.
        If bResetValues Then
            ResetListDBField(oList)
        End If
    End Sub

    Public Function FieldExists(ByVal sField As String) As Boolean
        Dim sEH As String = String.Empty

        Try
            FieldExists = DBSystemLists.FieldExists("Symbols", sField)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Function

    ''' <summary>
    ''' bForce skips the existence check, so the ALTER is sent even for an existing column. Unlike
    ''' the other overload, this one does not release the databases around the change.
    ''' </summary>
    Friend Function AddListDBField(ByVal sListShortName As String, ByVal bForce As Boolean) As Boolean
        If bForce OrElse DBSystemLists.FieldExists("Symbols", sListShortName) = False Then
            Dim sSQL As String = "ALTER TABLE [Symbols] ADD [" & SQLFixup(sListShortName) & "] INTEGER DEFAULT 0"
            DBSystemLists.ExecuteNonQuery(sSQL)
            ' When the column exists and bForce is False, the function returns the default False.
            Return True
        End If
    End Function

    Friend Function DeleteListDBField(ByVal oList As CSymbolList) As Boolean
        ' Returns the default False when there is no column to drop.
        If DBSystemLists.FieldExists("Symbols", oList.ListShortName) = True Then
            'close currently-open light symbols db connections
            ReleaseDatabase("US", enuSymbolType.Stock, False)
            Dim sSQL As String
            Try
                sSQL = "ALTER TABLE [Symbols] DROP " & SQLFixup(oList.ListShortName)
                DBSystemLists.ExecuteNonQuery(sSQL)
            Finally
                'reopen light symbols db connections
                AcquireDatabase("US", enuSymbolType.Stock, False)
            End Try
            Return True
        End If
    End Function

    Public Sub ResetListDBField(ByVal oList As CSymbolList)
        Dim sEH As String = String.Empty

        Try
            ' This clears the marker for every symbol in the table, not just the symbols in this
            ' list. It runs through the DAO connection rather than DBSystemLists.
            Dim sSQL As String = "UPDATE [Symbols] SET [" & SQLFixup(oList.ListShortName) & "] = 0"
            DAOSystemLists.Execute(sSQL)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub

    Public Sub ResetListDBField(ByVal oList As CSymbolList, ByVal bCheckFieldExists As Boolean)
        Dim sEH As String = String.Empty

        Try
            ' The column is reset only when it exists, so a missing column causes no update error.
            If DBSystemLists.FieldExists("Symbols", SQLFixup(oList.ListShortName)) = True Then
                ResetListDBField(oList)
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub

#Region "Loading Pair Traders into CSymbolListManager"

    Public Function LoadAllLists() As Boolean

        Dim sEH As String = String.Empty
        Dim colFoldersTemp As CSymbolListFolderCollection

        Try

            'Load the folder and list objects from XML.
            colFoldersTemp = New CSymbolListFolderCollection
            Try
                With colFoldersTemp
                    'Get all list names from the xml file.
                    If LoadLists(colFoldersTemp) Then
                        If LoadStaticList(colFoldersTemp) Then
                            'The static list folder has already been defined, add user's Mine folder.
                            LoadMySymbolsLists(colFoldersTemp(0))
                        End If
                        'Load user specific static list properties
                        LoadStaticListProfile(colFoldersTemp)
                        ' Group lists are loaded only for users with the group trader
                        ' authorization.
                        If goSecurity.AuthorizedGroupTrader Then
                            'Load all of the group lists that the user is a member of. [TT#4809]
                            LoadCustomGroups(colFoldersTemp)
                        End If
                        ' This runs after the static, profile and group lists are all in the
                        ' collection.
                        ConvertStartListsToObjects(colFoldersTemp)
                    Else
                        Return False
                    End If
                End With
            Finally
                ' Folders is replaced in the Finally, so it is replaced even when LoadLists
                ' returns False or a later step throws. In that case it holds whatever was loaded
                ' so far.
                Folders = colFoldersTemp
            End Try
            ' The timeframes are refreshed only after a successful load, never on the Return False
            ' path.
            UpdateTimeframesCollection()

            Return True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Function

    '===============================================================================

    Private Sub InsertPairTraderFolderIntoDB()
        Dim iRecordsAffected As Int32
        Dim oFolderExists As Object
        Dim sSQL As String = "SELECT * FROM Folders WHERE FolderName = 'PairTrader'"
        ' ExecuteScalar yields the first column of the first row. Nothing or DBNull means there is
        ' no PairTrader folder yet.
        oFolderExists = moDBSystemLists.ExecuteScalar(sSQL)
        If oFolderExists Is Nothing OrElse IsDBNull(oFolderExists) Then
            ' The VALUES list has no column names, so it must follow the Folders table's column
            ' order and count. The folder ID is fixed at 4000.
            sSQL = "INSERT INTO [Folders] VALUES(4000, 'PairTrader', 0, True, True, False, '')"
            iRecordsAffected = moDBSystemLists.ExecuteNonQuery(sSQL)
        End If
    End Sub

#End Region

End Class
