Option Strict Off
Option Explicit On

Partial Public Class CSymbolList

    ''' <summary>A list of the name in the folder; its ID and kind are set by whoever adds it.</summary>
    Public Sub New(ByVal sListName As String, ByVal sFolderID As String)
        msListName = sListName
        msFolderID = sFolderID
        msListID = ""
        msFolderLookupID = ""
        msParentListID = ""
        msDescription = ""
        msScript = ""
        msSortCriteria = ""
        msSQLText = ""
        msTemplate = ""
        msSortOrder = "ASC"
        msVTGroupName = ""
        mcBasedOn = "U"c
        mnPeriodicity = enuPeriodicity.enuPeriodDaily
        mnCompression = 1
    End Sub

    Public Sub New(ByVal sListName As String)
        Me.New(sListName, "")
    End Sub

End Class
