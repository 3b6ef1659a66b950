Option Strict Off
Option Explicit On

Partial Public Class CSymbolListManager

    ''' <summary>
    ''' Reads the folders (table Folders) and their lists (table Lists, each with its OmniScript)
    ''' of the OmniScan database into colFolders. A user list (negative ID) is a custom list, one
    ''' of the PairTrader folder a PairTrader list, one with a positive lookup ID an industry group
    ''' list; the others are system lists. False when the tables can't be read.
    ''' </summary>
    Private Function LoadLists(ByVal colFolders As CSymbolListFolderCollection) As Boolean
        Dim rsFolders As dao.Recordset = DAOSystemLists.OpenRecordset("SELECT * FROM [" & msSQLSymbolFolderTable & "] ORDER BY [FolderID]", dao.RecordsetTypeEnum.dbOpenSnapshot)
        Try
            Do While Not rsFolders.EOF
                Dim oFolder As New CSymbolListFolder(CStr(rsFolders.Fields("FolderName").Value))
                oFolder.FolderID = CStr(rsFolders.Fields("FolderID").Value)
                oFolder.IsEditable = CBool(rsFolders.Fields("IsEditable").Value)
                oFolder.IsViewable = CBool(rsFolders.Fields("IsViewable").Value)
                oFolder.IsDeletable = CBool(rsFolders.Fields("IsDeletable").Value)
                colFolders.AddFolder(oFolder)
                rsFolders.MoveNext()
            Loop
        Finally
            rsFolders.Close()
        End Try

        Dim rsLists As dao.Recordset = DAOSystemLists.OpenRecordset("SELECT * FROM [" & msSQLSymbolListTable & "] ORDER BY [ListID]", dao.RecordsetTypeEnum.dbOpenSnapshot)
        Try
            Do While Not rsLists.EOF
                Dim oFolder As CSymbolListFolder = FindFolderByID(colFolders, CStr(rsLists.Fields("FolderID").Value))
                If oFolder IsNot Nothing Then
                    Dim oList As New CSymbolList(CStr(rsLists.Fields("ListName").Value), oFolder.FolderID)
                    oList.ListID = CStr(rsLists.Fields("ListID").Value)
                    Dim nLookup As Integer = CInt(Val(ScreenForNull(rsLists.Fields("FolderLookupID").Value, 0)))
                    If oFolder.IsPairTraderFolder Then
                        oList.SetDefaultProperties(enuListType.enuPairTrader)
                    ElseIf CInt(oList.ListID) < 0 Then
                        oList.SetDefaultProperties(enuListType.enuCustomList)
                    ElseIf nLookup > 0 Then
                        oList.SetDefaultProperties(enuListType.enuIndustryGroupList)
                    Else
                        oList.SetDefaultProperties(enuListType.enuSystemList)
                    End If
                    SetListData(oList, rsLists)
                    oFolder.Lists.AddList(oList)
                End If
                rsLists.MoveNext()
            Loop
        Finally
            rsLists.Close()
        End Try
        Return True
    End Function

End Class
