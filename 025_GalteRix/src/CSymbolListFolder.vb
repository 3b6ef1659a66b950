' Represents a named folder of symbol lists that is exposed to COM and compared through
' IComparable. It holds a folder name, an ID, three permission flags and a CSymbolListCollection
' that is created on first use. The classification properties derive the folder's kind from fixed
' ID and name values. IsAnalyzed, IsAlwaysAnalyzed and ContainsTimeframe each scan the lists in
' the collection. Lists enter through the two AddList overloads and leave through DeleteList, and
' CopyTo clones the folder into another folder, optionally keeping only its analyzed lists. Most
' getters and methods wrap their body in a Try whose filter hands exceptions to
' modOTError.FilterNativeException, logs the ones it accepts, and then returns the default value
' of the member's type.
Option Strict On
Option Explicit On

Imports DevComponents.DotNetBar
Imports VTBase80
Imports VTUtility80
Imports VTEditor80
Imports VTVBA80
Imports VTVendorUtils80

Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Management

<ComClass(CSymbolListFolder.ClassId, CSymbolListFolder.InterfaceId, CSymbolListFolder.EventsId)> _
Partial Public Class CSymbolListFolder
    Implements IComparable
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "E2837842-7ECC-402C-9D9B-26B6A94A7233"
    Public Const InterfaceId As String = "5C6D1087-292E-4B16-8088-B0EFFF24414E"
    Public Const EventsId As String = "72743A8D-4201-4025-BA39-E7D8B251EC1E"
#End Region

#Region "Class Member Variables"
    ''' <summary>
    ''' Backing fields for the public properties. CopyTo writes them directly on the target folder,
    ''' so the FolderName setter's validation is not applied when copying.
    ''' </summary>
    Private msFolderName As String
    Private msFolderID As String
    Private mbIsEditable As Boolean
    Private mbIsDeletable As Boolean
    Private mbIsViewable As Boolean
    ''' <summary>
    ''' Stays Nothing until the Lists getter first runs. DeleteList, CopyTo and ContainsTimeframe
    ''' read this field directly instead of going through Lists.
    ''' </summary>
    Private moSymbolLists As CSymbolListCollection

#End Region

#Region "Public Class Properties"
    Public Property FolderName() As String
        Get
            Dim sNativeStack As String = String.Empty

            ' If FilterNativeException accepts an exception, it is logged and the getter falls
            ' through, returning the default of the property type: Nothing here, False for the
            ' Boolean getters. An exception the filter rejects propagates to the caller.
            Try
                FolderName = msFolderName
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal oNewValue As String)
            ' A name that fails IsValidFolderName, that is a zero-length string, is dropped
            ' silently and the previous name is kept.
            If IsValidFolderName(oNewValue) Then
                msFolderName = oNewValue
            End If
        End Set
    End Property
    Public Property FolderID() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try
                FolderID = msFolderID
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal oNewValue As String)
            ' No validation is done here, so any string is stored. IsStaticFolder,
            ' IsCustomGroupFolder and IsUserFolder all derive their results from this value.
            msFolderID = oNewValue
        End Set
    End Property
    Public ReadOnly Property Lists() As CSymbolListCollection
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Because the collection is created on demand, every access through Lists shares
                ' the same collection instance, and the property returns Nothing only when an
                ' exception was logged.
                If moSymbolLists Is Nothing Then
                    moSymbolLists = New CSymbolListCollection
                End If
                Lists = moSymbolLists
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property
    Public Property IsEditable() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                IsEditable = mbIsEditable
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal oNewValue As Boolean)
            mbIsEditable = oNewValue
        End Set
    End Property
    Public Property IsDeletable() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                IsDeletable = mbIsDeletable
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal oNewValue As Boolean)
            mbIsDeletable = oNewValue
        End Set
    End Property
    ReadOnly Property IsAnalyzed() As Boolean
        Get
            Dim oSymbolList As CSymbolList
            Dim sNativeStack As String = String.Empty

            Try
                ' Returns True at the first list that is analyzed itself or has an analyzed child,
                ' and an empty folder yields False. Or does not short-circuit, so both checks run
                ' for each list that is visited.
                For Each oSymbolList In Lists
                    If oSymbolList.IsAnalyzed Or oSymbolList.IsAnyChildAnalyzed Then
                        IsAnalyzed = True
                        Exit Property
                    End If
                Next
                IsAnalyzed = False
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Property IsViewable() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                IsViewable = mbIsViewable
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal oNewValue As Boolean)
            mbIsViewable = oNewValue
        End Set
    End Property

    Public ReadOnly Property IsStaticFolder() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' The comparison is case-sensitive, and only a FolderID of exactly "0" marks the
                ' static folder.
                IsStaticFolder = String.Compare(FolderID, "0") = 0
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property IsCustomGroupFolder() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' This kind is matched on the ID, not the name, and case-sensitively, so
                ' "mygroups" would not qualify.
                IsCustomGroupFolder = String.Compare(FolderID, "MYGROUPS") = 0
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property IsOmniScanFolder() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' This kind is defined by exclusion: any folder that is not static, custom-group
                ' or PairTrader counts here. That includes a folder whose ID is, for example,
                ' "-3".
                IsOmniScanFolder = Not (Me.IsStaticFolder OrElse Me.IsCustomGroupFolder OrElse Me.IsPairTraderFolder)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property IsPairTraderFolder() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Unlike the other kinds, this one is recognised by FolderName rather than
                ' FolderID.
                IsPairTraderFolder = String.Compare(FolderName, "PairTrader") = 0
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property IsUserFolder As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Parses FolderID as an integer and tests its sign. For example, "-5" gives True,
                ' while "0" or "12" gives False. A Nothing ID converts to 0 and so gives False.
                IsUserFolder = Convert.ToInt32(FolderID) < 0
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property
    ReadOnly Property IsAlwaysAnalyzed() As Boolean
        Get
            Dim oSymbolList As CSymbolList
            Dim sNativeStack As String = String.Empty

            Try
                ' An empty folder is reported as False here, although the loop below would
                ' otherwise fall through to True for it.
                If Lists.Count = 0 Then
                    IsAlwaysAnalyzed = False
                    Exit Property
                End If

                For Each oSymbolList In Lists
                    ' A single list that is based on "U" or is not always analyzed makes the whole
                    ' folder False. For example, with lists [always, always, BasedOn "U"], the
                    ' loop stops at the third list and returns False.
                    If oSymbolList.BasedOn = "U" OrElse Not oSymbolList.IsAlwaysAnalyzed Then
                        IsAlwaysAnalyzed = False
                        Exit Property
                    End If
                Next
                IsAlwaysAnalyzed = True
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property


#End Region

#Region "Public Class Member Methods"
    'Add a list with only the specified name.
    Public Function AddList(sListName As String) As Boolean
        Dim oList As CSymbolList
        Dim sNativeStack As String = String.Empty

        Try
            ' The new list is given this folder's FolderID. Success means the collection returned
            ' a non-Nothing list.
            oList = Lists.AddList(New CSymbolList(sListName, Me.FolderID))
            AddList = (Not oList Is Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function
    Public Function AddList(oSymbolList As CSymbolList) As CSymbolList
        Dim sNativeStack As String = String.Empty

        Try
            ' The collection's return value is ignored, and the argument itself is handed back as
            ' the result.
            Lists.AddList(oSymbolList)
            AddList = oSymbolList
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function


    'Delete the list with the specified id (if it exists)
    Public Function DeleteList(sListID As String) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            ' Removal is delegated to the collection's ID-based Remove, and its Boolean result is
            ' passed back unchanged.
            DeleteList = moSymbolLists.Remove(sListID)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
    Public Function DeleteList(oSymbolList As CSymbolList) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            ' This overload works the same way, but it passes the list object itself to the
            ' collection's Remove.
            DeleteList = moSymbolLists.Remove(oSymbolList)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Function IsValidFolderName(sNewValue As String) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            ' Only the length is checked, so any non-empty string counts as valid, including one
            ' made of spaces.
            IsValidFolderName = sNewValue.Length > 0
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    'Copy the contents of this folder to another folder
    Public Sub CopyTo(oFolder As CSymbolListFolder, bAnalyzedOnly As Boolean)
        Dim oList As CSymbolList
        Dim sNativeStack As String = String.Empty

        ' Fields are assigned directly, bypassing the property setters, so an empty source name is
        ' copied as is. The target's existing lists are not cleared, and the new copies are
        ' appended to them.
        Try
            'First copy this folder's writable properties to the new folder
            oFolder.msFolderName = msFolderName
            oFolder.msFolderID = msFolderID
            oFolder.mbIsEditable = mbIsEditable
            oFolder.mbIsDeletable = mbIsDeletable
            oFolder.mbIsViewable = mbIsViewable

            'Then copy this folder's contents to the new folder
            For Each oList In moSymbolLists
                ' When bAnalyzedOnly is set, a list is skipped only when neither it nor any child
                ' is analyzed. For example, a list with no analysis of its own but one analyzed
                ' child is still copied.
                If bAnalyzedOnly Then
                    If Not oList.IsAnalyzed Then
                        If Not oList.IsAnyChildAnalyzed Then
                            'This is list has nothing below it that is analyzed,
                            '   so don't copy it
                            Continue For
                        End If
                    End If
                End If

                'This is analyzed or has analyzed children, so copy it.
                Dim oNewlist As New CSymbolList(oList.ListName, oList.FolderID)
                ' The new list takes its folder ID from the source list. The same bAnalyzedOnly
                ' flag is passed to the list's own CopyTo, so the filter also applies to what lies
                ' below it.
                oList.CopyTo(oNewlist, bAnalyzedOnly)

                ' Adding through the target's AddList goes through its Lists property, which
                ' creates the target's collection if it does not yet exist.
                oFolder.AddList(oNewlist)
            Next oList

            Exit Sub
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Function ContainsTimeframe(nTimeframeFilter As enuTimeframeFilter, oTimeframe As CPeriod) As Boolean
        Dim oList As CSymbolList
        Dim sNativeStack As String = String.Empty

        Try
            ' enuAll matches unconditionally, even for a folder with no lists. For any other
            ' filter, the first list that contains the timeframe decides the result.
            If nTimeframeFilter = enuTimeframeFilter.enuAll Then
                ContainsTimeframe = True
                Exit Function
            End If

            For Each oList In moSymbolLists
                If oList.ContainsTimeframe(nTimeframeFilter, oTimeframe) Then
                    ContainsTimeframe = True
                    Exit Function
                End If
            Next oList

            ContainsTimeframe = False
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Private Function CreateSymbolListFromID(sListID As String) As Boolean

        CreateSymbolListFromID = True

    End Function
    Private Function GetUniqueFolderID() As String

        GetUniqueFolderID = ""

        Exit Function

    End Function

    Public Function CompareTo(obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim oFolder As CSymbolListFolder
        Dim sNativeStack As String = String.Empty

        Try
            ' A string argument is resolved first as a folder ID and then as a folder name through
            ' goSymbolListManager. An unresolved string, or any other argument type, returns -1.
            If TypeOf (obj) Is CSymbolListFolder Then
                oFolder = CType(obj, CSymbolListFolder)
            ElseIf TypeOf obj Is String Then
                oFolder = goSymbolListManager.FindFolderByID(Nothing, DirectCast(obj, String))
                If oFolder Is Nothing Then
                    oFolder = goSymbolListManager.FindFolderByName(Nothing, DirectCast(obj, String))
                End If
                If oFolder Is Nothing Then
                    Return -1
                End If
            Else
                Return -1
            End If

            ' oFolder is declared as CSymbolListFolder, so this call binds to the strongly typed
            ' overload below rather than re-entering this one.
            Return CompareTo(oFolder)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    Public Function CompareTo(oFolder As CSymbolListFolder) As Integer
        Dim sNativeStack As String = String.Empty

        Try
            ' The result expresses equality only: 0 when both the ID and the name match
            ' case-sensitively, and -1 in every other case.
            If String.Compare(oFolder.FolderID, FolderID) = 0 AndAlso String.Compare(oFolder.FolderName, FolderName) = 0 Then
                Return 0
            Else
                Return -1
            End If
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
#End Region


End Class
