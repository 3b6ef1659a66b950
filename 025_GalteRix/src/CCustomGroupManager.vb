Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' The groups kept in one folder, each a text file of symbols (CCustomGroup): the custom groups
''' (My Groups), or the sub-groups of a static list (a folder under My Symbols).
''' </summary>
Public Class CCustomGroupManager

    ''' <summary>The country and exchange a symbol line without them gets.</summary>
    Friend Shared msDefCountry As String = "US"
    Friend Shared msDefExchange As String = ""

    Private msPath As String = ""
    Private ReadOnly mcolGroups As New SortedDictionary(Of String, CCustomGroup)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Loads the groups of the folder (created when missing).</summary>
    Public Sub Initialize(ByVal sPath As String)
        msPath = sPath
        mcolGroups.Clear()
        If Not Directory.Exists(msPath) Then Exit Sub
        For Each sFile As String In Directory.GetFiles(msPath, "*.TXT")
            Dim oGroup As New CCustomGroup
            oGroup.Initialize(sFile)
            oGroup.Load()
            mcolGroups(oGroup.Symbol) = oGroup
        Next
    End Sub

    ''' <summary>The groups by their symbol.</summary>
    Public ReadOnly Property Groups() As SortedDictionary(Of String, CCustomGroup)
        Get
            Return mcolGroups
        End Get
    End Property

    Public Function GroupExists(ByVal sSymbol As String) As Boolean
        Return mcolGroups.ContainsKey(If(sSymbol, ""))
    End Function

    Public Function GroupNameExists(ByVal sName As String) As Boolean
        For Each oGroup As CCustomGroup In mcolGroups.Values
            If String.Compare(oGroup.Name, sName, True) = 0 Then Return True
        Next
        Return False
    End Function

    Public Function AddGroup(ByVal sSymbol As String, ByVal sName As String) As CCustomGroup
        Dim oGroup As New CCustomGroup
        oGroup.Initialize(msPath, If(sSymbol, ""), If(sName, ""))
        mcolGroups(If(sSymbol, "")) = oGroup
        Return oGroup
    End Function

    ''' <summary>Deletes a group and its file.</summary>
    Public Sub RemoveGroup(ByVal sSymbol As String)
        Dim oGroup As CCustomGroup = Nothing
        If Not mcolGroups.TryGetValue(sSymbol, oGroup) Then Exit Sub
        oGroup.Delete()
        mcolGroups.Remove(sSymbol)
    End Sub

    ''' <summary>Deletes every group's file, and the folder itself with bDeleteFolder.</summary>
    Public Sub RemoveAllGroups(ByVal bDeleteFolder As Boolean)
        For Each oGroup As CCustomGroup In mcolGroups.Values
            oGroup.Delete()
        Next
        mcolGroups.Clear()
        If bDeleteFolder AndAlso Directory.Exists(msPath) Then Directory.Delete(msPath, True)
    End Sub

    ''' <summary>Writes every group's file.</summary>
    Public Sub Save()
        Directory.CreateDirectory(msPath)
        For Each oGroup As CCustomGroup In mcolGroups.Values
            oGroup.Save()
        Next
    End Sub

    ''' <summary>
    ''' Keeps the folder (an emptied list stays a list); its count is what its files hold.
    ''' </summary>
    Public Sub UpdateSymbolsCount()
        Directory.CreateDirectory(msPath)
    End Sub

    ''' <summary>The number of symbol lines in the folder's group files.</summary>
    Public Shared Function ReadSymbolsCount(ByVal sPath As String) As Integer
        Dim nCount As Integer
        If Not Directory.Exists(sPath) Then Return 0
        For Each sFile As String In Directory.GetFiles(sPath, "*.TXT")
            For Each sLine As String In File.ReadAllLines(sFile)
                If sLine.Trim.Length <> 0 Then nCount += 1
            Next
        Next
        Return nCount
    End Function

    ''' <summary>True when a list of that name has its folder under sParentPath.</summary>
    Public Function ListExists(ByVal sParentPath As String, ByVal sName As String) As Boolean
        Return Directory.Exists(Path.Combine(sParentPath, CFileDatabase.SymbolToFile(sName)))
    End Function

    ''' <summary>Renames a list's folder under sParentPath.</summary>
    Public Sub RenameList(ByVal sParentPath As String, ByVal sOldName As String, ByVal sNewName As String)
        Dim sOld As String = Path.Combine(sParentPath, CFileDatabase.SymbolToFile(sOldName))
        Dim sNew As String = Path.Combine(sParentPath, CFileDatabase.SymbolToFile(sNewName))
        If Directory.Exists(sOld) Then
            Directory.Move(sOld, sNew)
        Else
            Directory.CreateDirectory(sNew)
        End If
    End Sub

End Class
