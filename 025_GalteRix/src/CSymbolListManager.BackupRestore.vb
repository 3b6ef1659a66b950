' Builds and restores OmniScan symbol-list backups, and supplies DAO schema helpers. Export
' serializes folders and lists into an XML string: an OmniScan root node, then recursive Folder
' and SymbolList nodes. Restore reads a backup file and first copies the live list and folder
' tables into backup tables. It then deletes negative-ID folders and rebuilds objects from the
' XML. If deletion or parsing fails, the backup tables are copied back, so every step up to that
' point is undone. Progress and status helpers accept a missing form, so silent restores run the
' same code path without a dialog.
Imports VTUtility80.modChartUtils
Imports VTUtility80.modCognotec
Imports VTUtility80.modDateTime
Imports VTUtility80.modUtility
Imports VTUtility80.modRegistry
Imports VTUtility80.modStringsL
Imports VCheck.CIni
Imports Microsoft.VisualBasic.FileIO
Imports System.Text
Imports System.IO
Imports dao
Imports System.IO.Compression
Imports System.Collections.Specialized
Imports System.Xml
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports VTUtility80
Imports VTBase80

Partial Public Class CSymbolListManager

    ''' <summary>
    ''' Clears sFileName before showing the dialog, so a cancelled dialog leaves it empty and the
    ''' function returns False. The result is True only when the user confirmed a name.
    ''' </summary>
    Private Function GetSaveFileName(ByRef sFileName As String, _
        ByVal sDefaultPath As String, ByVal sDefaultFileName As String) As Boolean

        Dim dlgSave As New SaveFileDialog

        sFileName = ""

        With dlgSave
            .InitialDirectory = sDefaultPath
            ' With AddExtension on, a typed name without an extension gets ".otl" appended.
            .AddExtension = True
            .DefaultExt = "otl"
            .Title = "OmniScan List Export"
            .FileName = sDefaultFileName
            .Filter = "OmniTrader Symbol List files (*.otl)|*.otl"
            If .ShowDialog = DialogResult.OK Then
                sFileName = .FileName
            End If
        End With

        Return (Len(sFileName) > 0)

    End Function

    ''' <summary>
    ''' Serializes a flat collection of lists into one XML string. Each list writes its nested child
    ''' lists recursively. Returns False if the root node could not be started or the result is
    ''' empty.
    ''' </summary>
    Private Function CreateXMLListDefinition(ByRef sXMLListDefinition As String, ByVal oSymbolLists As CSymbolListCollection) As Boolean
        Dim ms As New MemoryStream
        Dim oSymbolList As CSymbolList
        Dim xmlText As XmlTextWriter
        Dim xmlWriter As StreamReader

        xmlText = New XmlTextWriter(ms, System.Text.Encoding.UTF8)

        With xmlText
            ' The root OmniScan element stays open; WriteEndDocument below closes it and any other
            ' element still open.
            If Not CreateXMLOmniScanNode(xmlText) Then Return False
            For Each oSymbolList In oSymbolLists
                CreateXMLSymbolListNode(xmlText, oSymbolList, True, True)
            Next
            .WriteEndDocument()
        End With

        ' The writer buffers output, so it must be flushed before the stream holds the full
        ' document.
        xmlText.Flush
        
        xmlWriter = New StreamReader(ms)
        ' Writing leaves the stream positioned at its end. Rewinding to 0 lets ReadToEnd return
        ' the whole document instead of an empty string.
        ms.Seek(0, SeekOrigin.Begin)
        sXMLListDefinition = xmlWriter.ReadToEnd
        
        xmlText.Close
        
        Return (Len(sXMLListDefinition) > 0)

    End Function

    ''' <summary>
    ''' Same as the list overload, but emits one Folder node per folder with its lists. It stops and
    ''' returns False as soon as any folder node fails.
    ''' </summary>
    Private Function CreateXMLListDefinition(ByRef sXMLListDefinition As String, ByVal oFolderColl As CSymbolListFolderCollection) As Boolean
        Dim ms As New MemoryStream
        Dim oFolder As CSymbolListFolder
        Dim xmlText As XmlTextWriter
        Dim xmlWriter As StreamReader

        xmlText = New XmlTextWriter(ms, System.Text.Encoding.UTF8)

        With xmlText
            If Not CreateXMLOmniScanNode(xmlText) Then Return False
            For Each oFolder In oFolderColl
                If Not CreateXMLFolderNode(xmlText, oFolder, True, True) Then Return False
            Next
            .WriteEndDocument()
        End With

        xmlText.Flush

        xmlWriter = New StreamReader(ms)
        ms.Seek(0, SeekOrigin.Begin)
        sXMLListDefinition = xmlWriter.ReadToEnd

        xmlText.Close

        Return (Len(sXMLListDefinition) > 0)

    End Function

    ''' <summary>
    ''' Starts the document and opens the OmniScan root element with a version and a US-formatted
    ''' timestamp. Returns False on any writer exception so callers abort before writing children.
    ''' </summary>
    Private Function CreateXMLOmniScanNode(ByRef xmlWriter As XmlTextWriter) As Boolean
        Dim ms As New MemoryStream

        Try
            With xmlWriter
                .WriteStartDocument()
                .WriteStartElement("OmniScan")
                .WriteAttributeString("version", "1.0")
                .WriteAttributeString("lastUpdated", DateFormatToUS(Now))
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    
    ''' <summary>
    ''' Writes a Folder element whose flags are stored as "-1" or "0"; for example, IsViewable True
    ''' gives isViewable="-1". With bCloseNode False the element is left open, so the caller can
    ''' append more content before closing it. Any exception, including one from a nested list node,
    ''' makes the function return False.
    ''' </summary>
    Private Function CreateXMLFolderNode(ByRef xmlWriter As XmlTextWriter, ByVal oFolder As CSymbolListFolder, _
        ByVal bAddChildren As Boolean, ByVal bCloseNode As Boolean) As Boolean
        Dim oSymbolList As CSymbolList
        Dim xmlText As XmlTextWriter

        Try
            xmlText = xmlWriter
            With xmlText
                .WriteStartElement("Folder")
                .WriteAttributeString("folderName", oFolder.FolderName)
                .WriteAttributeString("folderID", oFolder.FolderID)
                .WriteAttributeString("isViewable", CStr(IIf(oFolder.IsViewable, "-1", "0")))
                .WriteAttributeString("isEditable", CStr(IIf(oFolder.IsEditable, "-1", "0")))
                .WriteAttributeString("isDeletable", CStr(IIf(oFolder.IsDeletable, "-1", "0")))
                .WriteAttributeString("isAnalyzed", CStr(IIf(oFolder.IsAnalyzed, "-1", "0")))
                If bAddChildren Then
                    ' Each list in the folder is written with its own children and closed, so the
                    ' whole subtree ends up inside this Folder element.
                    If oFolder.Lists.Count > 0 Then
                        For Each oSymbolList In oFolder.Lists
                            CreateXMLSymbolListNode(xmlWriter, oSymbolList, True, True)
                        Next
                    End If
                End If
                If bCloseNode Then .WriteEndElement()
            End With

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes one SymbolList element with its attributes, an escaped SQLText child and the raw
    ''' script text. It then recurses into child lists when bAddChildren is set. Unlike the folder
    ''' writer it has no exception handling, so writer errors reach the caller.
    ''' </summary>
    Private Sub CreateXMLSymbolListNode(ByRef xmlWriter As XmlTextWriter, ByVal oSymbolList As CSymbolList, _
        ByVal bAddChildren As Boolean, ByVal bCloseNode As Boolean)
        Dim oTmpSL As CSymbolList
        Dim xmlText As XmlTextWriter

        xmlText = xmlWriter
        With xmlText
            .WriteStartElement("SymbolList")
            .WriteAttributeString("listName", oSymbolList.ListName)
            .WriteAttributeString("listID", oSymbolList.ListID)
            .WriteAttributeString("count", oSymbolList.CountText)
            .WriteAttributeString("basedOn", oSymbolList.BasedOn)
            .WriteAttributeString("compression", oSymbolList.Compression.ToString)
            ' Periodicity is written as its integer value, not its name.
            .WriteAttributeString("periodicity", CInt(oSymbolList.Periodicity).ToString)
            .WriteAttributeString("isViewable", CStr(IIf(oSymbolList.IsViewable, "-1", "0")))
            .WriteAttributeString("isEditable", CStr(IIf(oSymbolList.IsEditable, "-1", "0")))
            .WriteAttributeString("isDeletable", CStr(IIf(oSymbolList.IsDeletable, "-1", "0")))
            .WriteAttributeString("isClonable", CStr(IIf(oSymbolList.IsClonable, "-1", "0")))
            .WriteAttributeString("isAnalyzed", CStr(IIf(oSymbolList.IsAnalyzed, "-1", "0")))
            .WriteAttributeString("isAlwaysAnalyzed", CStr(IIf(oSymbolList.IsAlwaysAnalyzed, "-1", "0")))
            .WriteElementString("SQLText", oSymbolList.SQLText)
            ' WriteRaw inserts the text without escaping, so the script output must already be
            ' well-formed XML.
            .WriteRaw(CreateOmniScript(oSymbolList, False))
            If bAddChildren Then
                If oSymbolList.HasChildren Then
                    For Each oTmpSL In oSymbolList.Lists
                        CreateXMLSymbolListNode(xmlWriter, oTmpSL, True, True)
                    Next
                End If
            End If
            If bCloseNode Then .WriteEndElement()
        End With

    End Sub

    ''' <summary>
    ''' Delegates to ExportAllCustomLists. If it throws, the error is logged only when
    ''' FilterNativeException returns True, and the function returns False.
    ''' </summary>
    Public Function BackupOmniScan(ByVal bManual As Boolean) As Boolean

        Dim sStackTrace As String = String.Empty


        Try
            Return ExportAllCustomLists(bManual)
        Catch ex As Exception
            If FilterNativeException(IntPtr.Zero, sStackTrace) Then
                LogError(ex, nErrNum:=Err.Number, sErrPrompt:=Err.Description, sNewStack:=ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
            End If
        End Try

    End Function

    Public Function OmniScanBackupExists(ByVal bManual As Boolean) As Boolean

        Dim sStackTrace As String = String.Empty


        Try
            ' Looks for one of two backup file names, chosen by bManual, in the OmniScan
            ' application data folder. Any exception yields False.
            Return File.Exists(GetOmniScanApplicationDataPath() & TIIf(bManual, "OmniScanListBackup_Manual.osb", "OmniScanListBackup_Auto.osb"))
        Catch ex As Exception
            If FilterNativeException(IntPtr.Zero, sStackTrace) Then
                LogError(ex, nErrNum:=Err.Number, sErrPrompt:=Err.Description, sNewStack:=ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Replaces the current negative-ID folders with the contents of a backup file. bSilent
    ''' suppresses the confirmation prompt, the progress dialog and failure message boxes; bForce
    ''' suppresses only the prompt. bRecalculate reanalyzes lists afterwards. The backup tables make
    ''' the folder deletion and XML rebuild reversible. Any exception is logged through the same
    ''' filter and returns False.
    ''' </summary>
    Public Function RestoreFromBackup(ByVal bManual As Boolean, ByVal bForce As Boolean, ByVal bSilent As Boolean, _
        ByVal bRecalculate As Boolean, ByVal bCleanupListsFields As Boolean, ByVal bOTBackup As Boolean) As Boolean
        Dim sStackTrace As String = String.Empty


        Try
            Dim nListIndex As Integer
            Dim oFolder As CSymbolListFolder
            Dim sFilePath As String
            Dim oBatchDownload As frmBatchDownload = Nothing
            Dim col_Adds As StringCollection
            Dim col_Removes As StringCollection

            ' Both branches build the same path, so bOTBackup does not change which file is read.
            If bOTBackup Then
                sFilePath = GetOmniScanApplicationDataPath() & TIIf(bManual, "OmniScanListBackup_Manual.osb", "OmniScanListBackup_Auto.osb")
            Else
                sFilePath = GetOmniScanApplicationDataPath() & TIIf(bManual, "OmniScanListBackup_Manual.osb", "OmniScanListBackup_Auto.osb")
            End If

            If Not File.Exists(sFilePath) Then
                If Not bSilent Then
                    ShowRestoreFailedMessage("No OmniScan backup file was found.")
                End If
                Return False
            End If

            If Not bSilent And Not bForce Then
                Dim nResult As MsgBoxResult
                ' Under automated testing, the prompt is answered Yes without showing a dialog.
                If goGlobals.AutoTesting Or LoadStringBooleanFromIni(gsDalrizaINI, "Internal", "AutoTest") Then
                    nResult = MsgBoxResult.Yes
                Else
                    nResult = NSMsgBox("The OmniScan Restore process will revert your custom scans" & vbCrLf & _
                        "and folders to the last saved backup definition." & vbCrLf & vbCrLf & _
                        "Any changes made since the last backup will be lost." & vbCrLf & vbCrLf & _
                        "Do you want to continue?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, _
                         "OmniScan Restore")
                End If

                ' Anything but Yes, including the default No button, aborts before data is
                ' touched.
                If Not nResult = MsgBoxResult.Yes Then Return False
            End If

            goProcess.ProcessMajor = TL("Performing OmniScan restore...")
            goMouse.Busy()
            Cursor.Current = Cursors.WaitCursor

            ' In silent mode oBatchDownload stays Nothing. The progress and status helpers below
            ' ignore a Nothing form, so the same calls work in both modes.
            If Not bSilent Then
                oBatchDownload = New frmBatchDownload
                oBatchDownload.Initialize(TL("Import OmniScan Lists"))
                oBatchDownload.ProgressFileEnabled = False
                oBatchDownload.SetCancelable(False)
                oBatchDownload.SetCancelVisible(False)

                SetParent(oBatchDownload.Handle, gnAppWindow)
                CenterWindow(oBatchDownload.Handle, gnAppWindow, True)

                oBatchDownload.Show()
                oBatchDownload.Refresh()

                ' The main window is disabled while the progress window is shown. The Finally
                ' block re-enables it.
                If gnAppWindow.ToInt32 Then EnableWindow(gnAppWindow, False)
            End If

            Try

                ' Progress steps add up to 25 with cleanup (0, 10, 15, 20, 25) or 15 without it,
                ' before any recalculation.
                SetProgressOverall(oBatchDownload, 0)

                If bCleanupListsFields Then
                    SetStatusMessage(oBatchDownload, TL("Cleaning up the database..."))

                    ' Field changes are applied when CleanupListFields returns True; otherwise the
                    ' database is compacted instead.
                    If CleanupListFields(col_Adds, col_Removes) Then
                        AddRemoveFields(col_Adds, col_Removes)
                    Else
                        CompactDatabase("US")
                    End If

                    SetProgressOverall(oBatchDownload, GetProgressOverall(oBatchDownload) + 10)
                End If

                SetStatusMessage(oBatchDownload, TL("Backing up the existing data..."))

                'Back up existing symbol list and folder DB tables
                CreateBackupDBTables()

                SetProgressOverall(oBatchDownload, GetProgressOverall(oBatchDownload) + 5)

                SetStatusMessage(oBatchDownload, TL("Removing existing custom lists and folders..."))

                ' Walks from the last index down, so indexes still to be visited stay valid if a
                ' deletion removes the folder from Folders.
                For nListIndex = Me.Folders.Count - 1 To 0 Step -1
                    oFolder = Me.Folders.Item(nListIndex)
                    ' Only folders whose ID parses as a negative number are removed. For example,
                    ' "-3" is deleted while "5" or a non-numeric ID is kept.
                    If IsNumeric(oFolder.FolderID) Then
                        If CInt(oFolder.FolderID) < 0 Then
                            If Not Me.DeleteFolder(oFolder, True) Then
                                ' Copies the saved tables back over the live ones. Folders deleted
                                ' so far in this loop are then restored in the database.
                                RestoreBackupDBTables()
                                If bSilent Then
                                    Log("Error accessing user database..")
                                Else
                                    ShowRestoreFailedMessage("Error accessing user database..")
                                End If
                                Return False
                            End If
                        End If
                    End If
                Next

                SetProgressOverall(oBatchDownload, GetProgressOverall(oBatchDownload) + 5)

                SetStatusMessage(oBatchDownload, TL("Restoring the lists from the backup file..."))
                ' Parse or build failures also roll the tables back, undoing the folder deletions
                ' above.
                If Not RestoreBackupFile(sFilePath) Then
                    RestoreBackupDBTables()
                    If bSilent Then
                        Log("Invalid OmniScan XML definition")
                    Else
                        ShowRestoreFailedMessage("Invalid OmniScan XML definition")
                    End If
                    Return False
                End If

                SetStatusMessage(oBatchDownload, TL("Deleting the backup data..."))
                ' The backup tables are dropped only after the restore succeeded. Both failure
                ' paths drop them through RestoreBackupDBTables.
                DeleteBackupDBTables()

                SetProgressOverall(oBatchDownload, GetProgressOverall(oBatchDownload) + 5)

                If bRecalculate Then
                    'Recalculate all custom lists and folders
                    AnalyzeAllLists(True, True, oBatchDownload)
                End If

            Finally
                ' The Finally block also runs on the early Return False paths, so the cursor, the
                ' progress form and the main window are always reset.
                Cursor.Current = Cursors.Default
                goMouse.Done()

                If Not bSilent Then
                    oBatchDownload.Terminate()
                    oBatchDownload.Dispose()

                    If gnAppWindow.ToInt32 Then EnableWindow(gnAppWindow, True)
                End If
            End Try

            Return True

        Catch ex As Exception
            If FilterNativeException(IntPtr.Zero, sStackTrace) Then
                LogError(ex, nErrNum:=Err.Number, sErrPrompt:=Err.Description, sNewStack:=ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads the whole file, validates it as OmniScan XML and builds objects from the returned
    ''' node. Returns False when the file is missing or validation fails.
    ''' </summary>
    Private Function RestoreBackupFile(ByVal sFilePath As String) As Boolean
        Dim xmlNode As XmlNode
        Dim sr As StreamReader
        Dim sXMLDef As String = ""
        Dim sTmpXMLDef As String = ""

        If File.Exists(sFilePath) Then
            sr = New StreamReader(sFilePath)
            Try
                sXMLDef = sr.ReadToEnd
            Finally
                sr.Close()
            End Try
            sr = Nothing

            If Not IsValidOmniScanXML(sXMLDef, xmlNode) Then Return False

            Return (CreateOmniScanObjectsFromXML(xmlNode, True))
        End If

    End Function

    ''' <summary>
    ''' SELECT INTO creates each backup table as a full copy of the live table. Because SELECT INTO
    ''' creates the target, the tables must not already exist.
    ''' </summary>
    Private Sub CreateBackupDBTables()

        Dim sSQL As String

        'Delete first in case empty tables were left over from a previous restore attempt
        DeleteBackupDBTables()

        sSQL = "SELECT * INTO [" & msSQLSymbolListTableBackup & "] FROM [" & msSQLSymbolListTable & "]"
        Me.DBSystemLists.ExecuteNonQuery(sSQL)

        sSQL = "SELECT * INTO [" & msSQLSymbolFolderTableBackup & "] FROM [" & msSQLSymbolFolderTable & "]"
        Me.DBSystemLists.ExecuteNonQuery(sSQL)

    End Sub

    ''' <summary>
    ''' Empties the live tables before copying the backups in, so rows are not duplicated. It needs
    ''' the tables made by CreateBackupDBTables and drops them once done.
    ''' </summary>
    Private Sub RestoreBackupDBTables()

        Dim sSQL As String

        sSQL = "DELETE * FROM [" & msSQLSymbolListTable & "]"
        Me.DBSystemLists.ExecuteNonQuery(sSQL)

        sSQL = "DELETE * FROM [" & msSQLSymbolFolderTable & "]"
        Me.DBSystemLists.ExecuteNonQuery(sSQL)

        sSQL = "INSERT INTO [" & msSQLSymbolListTable & "] SELECT * FROM [" & msSQLSymbolListTableBackup & "]"
        Me.DBSystemLists.ExecuteNonQuery(sSQL)

        sSQL = "INSERT INTO [" & msSQLSymbolFolderTable & "] SELECT * FROM [" & msSQLSymbolFolderTableBackup & "]"
        Me.DBSystemLists.ExecuteNonQuery(sSQL)

        DeleteBackupDBTables()

    End Sub

    ''' <summary>
    ''' Checks existence before each DROP, so it can be called when no backup tables exist. It runs
    ''' before a backup, after a successful restore and at the end of a rollback.
    ''' </summary>
    Private Sub DeleteBackupDBTables()

        Dim sSQL As String

        If Me.DBSystemLists.TableExists(msSQLSymbolListTableBackup) Then
            sSQL = "DROP TABLE [" & msSQLSymbolListTableBackup & "]"
            Me.DBSystemLists.ExecuteNonQuery(sSQL)
        End If

        If Me.DBSystemLists.TableExists(msSQLSymbolFolderTableBackup) Then
            sSQL = "DROP TABLE [" & msSQLSymbolFolderTableBackup & "]"
            Me.DBSystemLists.ExecuteNonQuery(sSQL)
        End If

    End Sub

    ''' <summary>
    ''' When the reason is empty, no blank lines are added, and the message goes straight to the
    ''' support sentence.
    ''' </summary>
    Private Sub ShowRestoreFailedMessage(ByVal sReason As String)
        If Len(sReason) > 0 Then
            sReason &= vbCrLf & vbCrLf
        End If
        NSMsgBox("The OmniScan Restore process failed." & vbCrLf & vbCrLf & _
            sReason & "For help with this feature, please contact Customer Support.", vbCritical, "OmniScan Restore")
    End Sub

    ''' <summary>
    ''' Rebuilds the set of distinct timeframes used by criteria rules of the lists directly in each
    ''' folder; nested child lists are not visited. The duplicate check looks up the rule's own
    ''' timeframe object. The stored key and value are a new CPeriod built from its periodicity and
    ''' compression.
    ''' </summary>
    Private Sub UpdateTimeframesCollection()
        Dim oRule As CCriteriaRule
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim oTimeframe As CPeriod

        mcolTimeframes.Clear()
        For Each oFolder In Me.Folders
            For Each oList In oFolder.Lists
                For Each oRule In oList.CriteriaRules
                    If Not mcolTimeframes.ContainsKey(oRule.Timeframe) Then
                        oTimeframe = New CPeriod(oRule.Timeframe.Periodicity, oRule.Timeframe.Compression)
                        mcolTimeframes.Add(oTimeframe, oTimeframe)
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Creates a DAO field and appends it to the table's Fields collection. Size is applied only to
    ''' text fields; other types keep their default size.
    ''' </summary>
    Private Sub DAOCreateField(ByVal tbTable As TableDef, ByVal sName As String, ByVal nType As DataTypeEnum, ByVal nSize As Integer, ByVal bRequired As Boolean, ByVal oDefaultValue As Object)
        Dim fld As dao.Field

        fld = tbTable.CreateField(sName, nType)
        fld.Required = bRequired
        'If the field is a date and the default value is a string, then convert the default value to US standard
        If (nType = DataTypeEnum.dbDate) And (TypeOf oDefaultValue Is String) Then
            fld.DefaultValue = DateStringToUS(CType(oDefaultValue, String))
        Else
            fld.DefaultValue = oDefaultValue
        End If
        If nType = DataTypeEnum.dbText Then fld.Size = nSize
        tbTable.Fields.Append(fld)
    End Sub

    ''' <summary>
    ''' Table names are compared case-insensitively. If no table matches, the function falls through
    ''' and returns False.
    ''' </summary>
    Private Function DAOTableExists(ByVal oDatabase As Database, ByVal sTableName As String) As Boolean
        Dim oTabDef As TableDef

        For Each oTabDef In oDatabase.TableDefs
            If String.Compare(oTabDef.Name, sTableName, True) = 0 Then Return True
        Next

    End Function

    ''' <summary>
    ''' Compares field names in upper case, so "Symbol" matches "SYMBOL". Returns False when nothing
    ''' matches or when an exception is logged.
    ''' </summary>
    <CLSCompliant(False)> Public Function DAOFieldExists(ByVal td As dao.TableDef, ByVal sField As String) As Boolean

        Dim sStackTrace As String = String.Empty


        Try
            Dim nCtr As Integer
            Dim sTmpField As String

            sTmpField = UCase(sField)
            For nCtr = 0 To td.Fields.Count - 1
                If UCase(td.Fields(nCtr).Name) = sTmpField Then Return True
            Next

            Return False

        Catch ex As Exception
            If FilterNativeException(IntPtr.Zero, sStackTrace) Then
                LogError(ex, nErrNum:=Err.Number, sErrPrompt:=Err.Description, sNewStack:=ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Same case-insensitive search over the table's indexes; returns False on no match or on an
    ''' exception.
    ''' </summary>
    <CLSCompliant(False)> Public Function DAOIndexExists(ByVal td As dao.TableDef, ByVal sIndex As String) As Boolean

        Dim sStackTrace As String = String.Empty


        Try
            Dim nCtr As Integer
            Dim sTmpIndex As String

            sTmpIndex = UCase(sIndex)
            For nCtr = 0 To td.Indexes.Count - 1
                If UCase(td.Indexes(nCtr).Name) = sTmpIndex Then Return True
            Next

            Return False

        Catch ex As Exception
            If FilterNativeException(IntPtr.Zero, sStackTrace) Then
                LogError(ex, nErrNum:=Err.Number, sErrPrompt:=Err.Description, sNewStack:=ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds Access DDL from the flags. For example, name "idx", table "T", field "F" with bUnique
    ''' and bPrimary gives "CREATE UNIQUE INDEX idx ON T ([F] ASC) WITH PRIMARY ". Only the field
    ''' name is bracketed. Execution errors are logged, not rethrown.
    ''' </summary>
    <CLSCompliant(False)> Public Sub DAOCreateIndex(ByVal db As dao.Database, ByVal sIndexName As String, ByVal sTableName As String, _
        ByVal sFieldName As String, ByVal bUnique As Boolean, ByVal bPrimary As Boolean, ByVal bDisallowNull As Boolean, _
        ByVal bIgnoreNull As Boolean)

        Dim sStackTrace As String = String.Empty


        Try
            Dim sSQL As String

            sSQL = "CREATE " & IIf(bUnique, "UNIQUE ", "") & _
                    "INDEX " & sIndexName & " ON " & sTableName & " ([" & sFieldName & "] ASC)" & _
                    IIf(bPrimary Or bDisallowNull Or bIgnoreNull, " WITH ", "") & _
                    IIf(bPrimary, "PRIMARY ", "") & _
                    IIf(bDisallowNull, "DISALLOW NULL ", "") & _
                    IIf(bIgnoreNull, "IGNORE NULL ", "")
            db.Execute(sSQL)

        Catch ex As Exception
            If FilterNativeException(IntPtr.Zero, sStackTrace) Then
                LogError(ex, nErrNum:=Err.Number, sErrPrompt:=Err.Description, sNewStack:=ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Moves the old data folder into the current one and removes the old folder, in that order. It
    ''' then splits a single old backup file into auto and manual copies. Existing auto or manual
    ''' files are kept, and the old file is deleted afterwards.
    ''' </summary>
    Private Sub ConvertListsBackupV1ToV2()
        Dim sOSBPath1 As String
        Dim sOSBPathAuto2 As String
        Dim sOSBPathManual2 As String

        CopyDirectory(GetOmniScanApplicationDataPathV1(), False, GetOmniScanApplicationDataPath(), False, True, enuOverwriteMode.Overwrite_Always)
        Directory.Delete(GetOmniScanApplicationDataPathV1(), True)

        sOSBPath1 = GetOmniScanApplicationDataPath() & "OmniScanListBackup.osb"
        sOSBPathAuto2 = GetOmniScanApplicationDataPath() & "OmniScanListBackup_Auto.osb"
        sOSBPathManual2 = GetOmniScanApplicationDataPath() & "OmniScanListBackup_Manual.osb"
        If File.Exists(sOSBPath1) Then

            If Not File.Exists(sOSBPathAuto2) Then
                File.Copy(sOSBPath1, sOSBPathAuto2)
            End If

            If Not File.Exists(sOSBPathManual2) Then
                File.Copy(sOSBPath1, sOSBPathManual2)
            End If

            File.Delete(sOSBPath1)
        End If
    End Sub

    ''' <summary>
    ''' Ignores a Nothing form, which lets silent restores share the same calls.
    ''' </summary>
    Private Sub SetProgressOverall(ByVal progressForm As frmBatchDownload, ByVal nProgress As Integer)
        If progressForm Is Nothing Then Return


        progressForm.SetProgressOverall(nProgress)

    End Sub

    ''' <summary>
    ''' Returns 0 without a form, so relative increments in silent mode compute from 0 and are then
    ''' discarded.
    ''' </summary>
    Private Function GetProgressOverall(ByVal progressForm As frmBatchDownload) As Integer
        If progressForm Is Nothing Then Return 0

        Return progressForm.ProgressOverall
    End Function

    ''' <summary>
    ''' Like the progress setter, this does nothing when no form is shown.
    ''' </summary>
    Private Sub SetStatusMessage(ByVal progressForm As frmBatchDownload, ByVal sMessage As String)
        If progressForm Is Nothing Then Return

        progressForm.SetStatusMessage(sMessage)
    End Sub


End Class
