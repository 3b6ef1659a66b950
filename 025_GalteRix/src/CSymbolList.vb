' Models one node of a scan-list tree: a list or folder with display and permission flags, child
' lists, start lists that supply candidate symbols, criteria rules and an optional sort rule.
' Compile turns technical and quote-based rules into formula files and parses the other rules as
' script. Evaluate expects those files to exist; it filters the start lists' symbols through the
' rules, flags passing rows in the Symbols table column named by ListShortName, and writes the
' count to the Lists table. It then calls CalcSortCriteriaValues, which fills ScanSortValues, and
' GetSymbolsUsedInVb60 joins that table back in for ordering. Static lists bypass the database and
' read or write their symbols through CCustomGroupManager files under the application's My Symbols
' folder. Property getters and public methods wrap their bodies in a handler that logs through
' LogError when FilterNativeException accepts the exception.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports VTBase80
Imports VTUtility80
Imports VTVBA80

<ComClass("EA70ADCE-7FE2-46E0-93E2-F71A1F5A7544", "7F1DA88A-D582-41AE-B1BB-990E524B14D3", "8D85900A-6005-474D-A5CA-1DBF1F266B29")> _
Partial Public Class CSymbolList

    'local variable(s) to hold property value(s)
    Private msListName As String 'local copy
    ''' <summary>
    ''' Holds integer text. IsUserList converts it with Convert.ToInt32, and a leading minus makes
    ''' ListShortName use the LIST_U prefix. Evaluate, SaveCount and CalcSortCriteriaValues splice
    ''' it unquoted into SQL statements.
    ''' </summary>
    Private msListID As String 'local copy
    Private msFolderID As String 'local copy
    ''' <summary>
    ''' Read by IsIndustryGroup, which treats a positive integer here as an industry-group folder;
    ''' empty or non-numeric text counts as zero.
    ''' </summary>
    Private msFolderLookupID As String 'local copy
    ''' <summary>
    ''' Each SetDefault routine sets this to the list's own ID, so a freshly defaulted list names
    ''' itself as its parent until a caller changes it.
    ''' </summary>
    Private msParentListID As String
    Private msDescription As String 'local copy
    Private msScript As String 'local copy
    ''' <summary>
    ''' Text held for SortCriteriaText. It is independent of moSortCriteria, the rule object that
    ''' Compile, CalcSortCriteriaValues and GetSymbolsUsedInVb60 actually use, so setting one never
    ''' updates the other.
    ''' </summary>
    Private msSortCriteria As String 'local copy
    ''' <summary>
    ''' WHERE-clause fragment that selects this list's symbols from the Symbols table. The default
    ''' routines build it from ListShortName or from the StaticLists column, and SQLTextActive wraps
    ''' it with the active-status filter.
    ''' </summary>
    Private msSQLText As String 'local copy
    Private msTemplate As String 'local copy
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Integer
    Private mbIsDeletable As Boolean 'local copy
    Private mbIsEditable As Boolean 'local copy
    Private mbIsViewable As Boolean 'local copy
    Private mbIsClonable As Boolean 'local copy
    ''' <summary>
    ''' The IsAnalyzed and IsAlwaysAnalyzed setters keep this True whenever mbIsAlwaysAnalyzed is
    ''' True.
    ''' </summary>
    Private mbIsAnalyzed As Boolean 'local copy
    Private mbIsAlwaysAnalyzed As Boolean
    Private mbIsQueryBased As Boolean 'local copy
    ''' <summary>
    ''' IsAnalyzable accepts only F, D and M. The static and group defaults store U and G, which
    ''' makes those lists non-analyzable, so Evaluate returns at once for them.
    ''' </summary>
    Private mcBasedOn As Char 'F=Fundamental, M=Momentum, D=Demand
    Private msPassword As String 'local copy
    Private mnListType As enuListType 'local copy
    Private mnUpdateInterval As Integer 'local copy
    Private mbUpdatePeriodically As Boolean 'local copy
    ''' <summary>
    ''' Number of symbols that passed the last evaluation, or the symbol count written by
    ''' UpdateSymbols. Evaluate zeroes it before counting, and Evaluate and SaveCount persist it to
    ''' the Lists table.
    ''' </summary>
    Private mnPassedCount As Integer
    ''' <summary>
    ''' Date.MinValue means unset; the LastEdited getter replaces it with the current time on first
    ''' read and keeps that value.
    ''' </summary>
    Private mdLastEdited As Date
    Private mdLastCalculated As Date
    ''' <summary>
    ''' Ordered rules. A rule's one-based position names its formula file (ListFileName_n), so
    ''' reordering rules after Compile leaves Evaluate reading files built for other rules until
    ''' Compile runs again.
    ''' </summary>
    Private mcolCriteriaRules As CCriteriaRuleCollection
    ''' <summary>
    ''' Nothing means the list has no sort rule: Compile skips the sort step and
    ''' CalcSortCriteriaValues returns at once.
    ''' </summary>
    Private moSortCriteria As CCriteriaRule
    ''' <summary>
    ''' Spliced verbatim as the direction after the value column in the ORDER BY clauses of
    ''' GetSymbolsUsedInVb60, so it must be text the SQL accepts there.
    ''' </summary>
    Private msSortOrder As String
    Private msVTGroupName As String
    ''' <summary>
    ''' Child nodes of this list or folder. The Lists getter creates it on first read, and the
    ''' recursive searches, CopyTo and GetLists walk it.
    ''' </summary>
    Private mcolSubListColl As CSymbolListCollection
    ''' <summary>
    ''' Lists whose symbols form the candidate set in Evaluate; with none, a non-query-based list
    ''' returns before anything is counted.
    ''' </summary>
    Private moStartLists As CSymbolListCollection
    ''' <summary>
    ''' SortedList whose keys and values are both the symbol text, filled through AddStaticSymbol.
    ''' </summary>
    Private moStaticSymbols As SortedList
    ''' <summary>
    ''' Holds IDs only; nothing in this class keeps it in step with moStartLists.
    ''' </summary>
    Private masStartListIDs As ArrayList
    ''' <summary>
    ''' Not created here; it stays Nothing until the Symbols setter or CopyTo assigns a table.
    ''' </summary>
    Private moSymbols As DataTable


    Public Property VTGroupName() As String
        Set(ByVal Value As String)
            ' IsValidListName only checks for a non-empty string. A rejected name shows a message
            ' box instead of throwing and leaves the previous value in place.
            If IsValidListName(Value) Then
                msVTGroupName = Value
            Else
                MsgBox("Invalid List Name", , "Invalid List Name")
            End If
        End Set
        Get
            ' The string handed to FilterNativeException is appended to the logged stack trace
            ' under the native-exception heading; when the handler runs, the getter returns
            ' whatever had been assigned to it, Nothing here.
            Dim tempGetResult As String = String.Empty
            Try
                VTGroupName = msVTGroupName
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)
            End Try
        End Get
    End Property


    Public ReadOnly Property Lists() As CSymbolListCollection
        Get
            Dim tempGetResult As String = String.Empty
            Try
                ' Created on first read so that callers, including the recursive walks over Lists,
                ' never iterate Nothing on a leaf with no children.
                If mcolSubListColl Is Nothing Then
                    mcolSubListColl = New CSymbolListCollection
                End If
                Lists = mcolSubListColl
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
    End Property

    Public ReadOnly Property StartLists() As CSymbolListCollection
        Get
            Dim tempGetResult As String = String.Empty

            Try
                ' Created on first read. AddStartList reads this property before it touches
                ' moStartLists directly, which is what guarantees that field exists there.
                If moStartLists Is Nothing Then
                    moStartLists = New CSymbolListCollection
                End If
                StartLists = moStartLists
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
    End Property

    Public ReadOnly Property StartListIDs() As ArrayList
        Get
            Dim tempGetResult As String = String.Empty

            Try
                ' Filled only by AddStartListID, which appends without a duplicate check.
                If masStartListIDs Is Nothing Then
                    masStartListIDs = New ArrayList
                End If
                StartListIDs = masStartListIDs
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
    End Property


    Public Property CriteriaRules() As CCriteriaRuleCollection
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            Dim tempGetResult As String = String.Empty

            Try
                ' Re-created empty whenever the field is Nothing, so assigning Nothing through the
                ' setter turns into an empty rule collection on the next read.
                If mcolCriteriaRules Is Nothing Then
                    mcolCriteriaRules = New CCriteriaRuleCollection
                End If
                CriteriaRules = mcolCriteriaRules
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
        Set(ByVal Value As CCriteriaRuleCollection)
            'used when assigning a value to the property, on the left side of an assignment.
            mcolCriteriaRules = Value
        End Set
    End Property

    Public Property SortCriteria() As CCriteriaRule
        Get
            Dim tempGetResult As String = String.Empty
            Try
                ' No lazy creation: Nothing is a valid result and means the list is unsorted.
                SortCriteria = moSortCriteria
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
        Set(ByVal Value As CCriteriaRule)
            moSortCriteria = Value
        End Set
    End Property

    Public Property SortOrder() As String
        Get
            Dim tempGetResult As String = String.Empty
            Try
                SortOrder = msSortOrder
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
        Set(ByVal Value As String)
            msSortOrder = Value
        End Set
    End Property

    Public ReadOnly Property LastCriteriaRule() As CCriteriaRule
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            Dim tempGetResult As String = String.Empty

            Try
                ' Items are indexed from zero, so with three rules this returns Item(2); an empty
                ' collection returns Nothing.
                If CriteriaRules.Count > 0 Then
                    LastCriteriaRule = CriteriaRules.Item(CriteriaRules.Count - 1)
                Else
                    LastCriteriaRule = Nothing
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
    End Property
    Public ReadOnly Property StaticSymbols() As SortedList
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            Dim tempGetResult As String = String.Empty

            Try
                ' Created on first read; AddStaticSymbol and DeleteStaticSymbol scan its keys
                ' through this property.
                If moStaticSymbols Is Nothing Then
                    moStaticSymbols = New SortedList
                End If
                StaticSymbols = moStaticSymbols
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
    End Property


    Public Property Symbols() As DataTable
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            Dim tempGetResult As String = String.Empty

            Try

                ' Returns Nothing until a table is assigned. CopyTo hands the same DataTable
                ' reference to the copy, so both lists then share one table.
                Symbols = moSymbols
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
        Set(ByVal Value As DataTable)
            'used when assigning a value to the property, on the left side of an assignment.
            moSymbols = Value
        End Set
    End Property

    Public Property ListName() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            Dim tempGetResult As String = String.Empty

            Try
                ListName = msListName
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            If IsValidListName(Value) Then
                ' SetAttributeAtDatabase returns True unconditionally, so every non-empty name is
                ' stored; an empty name is dropped silently, with no message box unlike
                ' VTGroupName.
                If SetAttributeAtDatabase(Value) Then
                    'only set it in the sub if it is actually stored in the database
                    'This prevents the list from importing with this value set.
                    'And prevents an error during the import because the value that
                    'is set at the database/clientdatabase is limited to 30 characters
                    'where the list names are generally longer.
                    msListName = Value
                End If
            End If

        End Set
    End Property
    Public ReadOnly Property ListShortName() As String
        Get
            Dim tempGetResult As String = String.Empty

            Try
                ' Maps the list ID to its column in the Symbols table: ID "-12" gives "LIST_U12"
                ' and ID "7" gives "LIST_7". This matches BuildListShortName for the same number.
                If msListID.Substring(0, 1) = "-" Then
                    ListShortName = ("LIST_U" & msListID.Substring(1))
                Else
                    ListShortName = ("LIST_" & msListID)
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, tempGetResult) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & tempGetResult, False)

            End Try
        End Get
    End Property

    Public ReadOnly Property ListFileName() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                ' Delegates to the shared overload with the current name, so both overloads always
                ' agree for a given name.
                ListFileName = ListFileName(msListName)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property
    Public Shared ReadOnly Property ListFileName(ByVal sListName As String) As String
        Get
            Dim sReturn As String = String.Empty
            Try
                ' The result is the base of every formula file name this class writes or reads:
                ' ListFileName_n for rule n, ListFileName_Sort_1 for the sort rule, and the
                ' headings that ReformatErrors searches for.
                ListFileName = CIDE.MakeValidVBAFileName(sListName)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property

    Public Property ListID() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                ListID = msListID
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            ' No validation here; because the ID is later parsed with Convert.ToInt32 and spliced
            ' unquoted into SQL, callers are expected to pass integer text.
            msListID = Value
        End Set
    End Property

    Public ReadOnly Property DescriptiveID() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                Dim sPrefix As String = ""
                ' For a custom list with ID "-5" this yields "CustList-5". Pair-trader lists and
                ' any type not matched below keep the empty prefix, so they yield the bare ID.
                Select Case ListType
                    Case enuListType.enuSystemList
                        sPrefix = "SysList"
                    Case enuListType.enuCustomList
                        sPrefix = "CustList"
                    Case enuListType.enuIndustryGroupList
                        sPrefix = "IGList"
                    Case enuListType.enuCustomGroup
                        sPrefix = "CustGroup"
                    Case enuListType.enuStaticSymbolList
                        sPrefix = "StatList"
                End Select

                DescriptiveID = sPrefix & msListID
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property

    Public Property ParentListID() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                ParentListID = msParentListID
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            msParentListID = Value
        End Set
    End Property

    Public Property FolderID() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                FolderID = msFolderID
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            msFolderID = Value
        End Set
    End Property

    Public Property FolderLookupID() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                FolderLookupID = msFolderLookupID
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            msFolderLookupID = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                Description = msDescription
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Property Script() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                Script = msScript
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            msScript = Value
        End Set
    End Property


    Public Property SortCriteriaText() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                ' Returns the stored text only; it is not derived from SortCriteria and does not
                ' change when that rule object is replaced.
                SortCriteriaText = msSortCriteria
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            msSortCriteria = Value
        End Set
    End Property

    Public Property SQLText() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                SQLText = msSQLText
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            msSQLText = Value
        End Set
    End Property

    Public Property UpdatePeriodically() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                UpdatePeriodically = mbUpdatePeriodically
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbUpdatePeriodically = Value
        End Set
    End Property

    Public Property UpdateInterval() As Integer

        Get
            Dim sReturn As String = String.Empty
            Try
                UpdateInterval = mnUpdateInterval
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Integer)
            mnUpdateInterval = Value
        End Set
    End Property


    Public ReadOnly Property SQLTextActive() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                ' Adds the active-status filter around a non-empty clause: "[LIST_7] <> 0" becomes
                ' "([LIST_7] <> 0) AND ([Status]='A')". An empty clause is returned unchanged, so
                ' callers that splice it after WHERE must handle that case themselves.
                If msSQLText.Length > 0 Then
                    SQLTextActive = "(" & msSQLText & ") AND ([Status]='A')"
                Else
                    SQLTextActive = msSQLText
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property

    Public Property IsEditable() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                IsEditable = mbIsEditable
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsEditable = Value
        End Set
    End Property

    Public Property IsViewable() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                IsViewable = mbIsViewable
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsViewable = Value
        End Set
    End Property

    Public Property IsDeletable() As Boolean
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            Dim sReturn As String = String.Empty
            Try
                IsDeletable = mbIsDeletable
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            'used when assigning a value to the property, on the left side of an assignment.
            mbIsDeletable = Value
        End Set
    End Property
    '-----------------------------------------------------------------------------------------------------
    Public ReadOnly Property IsClonable() As Boolean
        Get
            'A Sort only list is not clonable
            Dim sReturn As String = String.Empty
            Try

                ' Derived rather than stored: every query-based list reports False and every other
                ' list reports True.
                IsClonable = (Not IsQueryBased)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property

    Public Property IsAnalyzed() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                IsAnalyzed = mbIsAnalyzed
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' While IsAlwaysAnalyzed is True, any assignment, including False, stores True, so the
            ' flag cannot be cleared until IsAlwaysAnalyzed is turned off first.
            If IsAlwaysAnalyzed Then
                mbIsAnalyzed = True
            Else
                mbIsAnalyzed = Value
            End If
        End Set
    End Property
    '---------------------------------------------------------------------------------
    Public ReadOnly Property IsAnyChildAnalyzed() As Boolean
        Get
            'This property may ONLY be used on non leaf lists
            Dim sReturn As String = String.Empty
            Try
                Dim oList As CSymbolList
                ' Depth-first over the child lists, stopping at the first hit. Or evaluates both
                ' operands, so a child's subtree is still walked even when that child is itself
                ' analyzed.
                For Each oList In Lists
                    If oList.IsAnalyzed Or oList.IsAnyChildAnalyzed Then
                        IsAnyChildAnalyzed = True
                        Exit Property
                    End If
                Next
                IsAnyChildAnalyzed = False
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property
    '---------------------------------------------------------------------------------
    Public Property IsAlwaysAnalyzed() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                IsAlwaysAnalyzed = mbIsAlwaysAnalyzed
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Setting True forces IsAnalyzed to True as well; setting False leaves IsAnalyzed as
            ' it was.
            mbIsAlwaysAnalyzed = Value
            If mbIsAlwaysAnalyzed Then
                IsAnalyzed = True
            End If
        End Set
    End Property
    '-----------------------------------------------------------------------------------------------------
    Public Property IsQueryBased() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                IsQueryBased = mbIsQueryBased
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsQueryBased = Value
        End Set
    End Property
    '-----------------------------------------------------------------------------------------------------
    Public Property BasedOn() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                ' Option Strict Off lets the Char field convert to a one-character String here,
                ' and lets IsAnalyzable compare it directly with string literals such as "F".
                BasedOn = mcBasedOn
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            ' Only the first character is kept, so "Momentum" stores 'M'. An empty string makes
            ' the indexing throw, and this setter has no handler to catch it.
            mcBasedOn = Value.ToCharArray()(0)
        End Set
    End Property
    '------------------------------------------------------------------------------------------------------------------------
    Public ReadOnly Property IsUserList() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                ' A user list is any list other than a custom group or static list whose numeric
                ' ID is negative, e.g. a custom list with ID "-3". Non-numeric ID text makes
                ' Convert.ToInt32 throw into the handler.
                If Not IsCustomGroup AndAlso Not IsStatic AndAlso Convert.ToInt32(ListID) < 0 Then
                    IsUserList = True
                Else
                    IsUserList = False
                End If
                Exit Property
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property

    '----------------------------------------------------------------------------------------------------------------------------
    Public ReadOnly Property IsOmniScan() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                ' True for every list type except static, custom group and pair-trader lists, so
                ' system, custom and industry-group lists all qualify.
                If Not IsStatic AndAlso Not IsCustomGroup AndAlso Not IsPairTrader Then
                    IsOmniScan = True
                Else
                    IsOmniScan = False
                End If
                Exit Property
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property
    '-----------------------------------------------------------------------------------------------------
    Public ReadOnly Property IsStatic() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                ' Compares ListType, not BasedOn, so a static list whose BasedOn was changed from
                ' "U" still counts as static here.
                IsStatic = (ListType = enuListType.enuStaticSymbolList)
                Exit Property
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property
    '-----------------------------------------------------------------------------------------------------
    Public ReadOnly Property IsCustomGroup() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                IsCustomGroup = (ListType = enuListType.enuCustomGroup)
                Exit Property
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property
    '-----------------------------------------------------------------------------------------------------
    Public ReadOnly Property IsPairTrader() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                IsPairTrader = (ListType = enuListType.enuPairTrader)
                Exit Property
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property
    '-----------------------------------------------------------------------------------------------------
    Public ReadOnly Property IsIndustryGroup() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                Dim nFolderLookupID As Integer
                nFolderLookupID = 0
                ' The length check avoids converting empty text, and IsNumeric guards CInt. For
                ' example "12" gives True, while "0", "" and "abc" give False.
                If (FolderLookupID.Length > 0) AndAlso IsNumeric(FolderLookupID) Then
                    nFolderLookupID = CInt(FolderLookupID)
                End If
                IsIndustryGroup = (nFolderLookupID > 0)
                Exit Property
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property

    '-----------------------------------------------------------------------------------------------------
    Public Property Template() As String
        Get
            Dim sReturn As String = String.Empty
            Try
                Template = msTemplate
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            msTemplate = Value
        End Set
    End Property


    Public Property ListType() As enuListType
        Get
            Dim sReturn As String = String.Empty
            Try
                ListType = mnListType
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As enuListType)
            mnListType = Value
        End Set
    End Property


    Public ReadOnly Property HasChildren() As Boolean
        Get
            'Used to see if a node contains other nodes seeing just lists can be in a folder or a Custom Group 
            'can contain another group.
            Dim sReturn As String = String.Empty
            Try
                ' Reads Lists, which creates the empty child collection if needed, so asking a
                ' leaf always returns False rather than failing.
                HasChildren = Lists.Count > 0
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property

    Public Property Count() As Integer

        Get
            Dim sReturn As String = String.Empty
            Try
                ' This is the same stored value that CountText formats; Evaluate, SaveCount,
                ' UpdateSymbols and the default routines all write it.
                Count = mnPassedCount
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Integer)
            mnPassedCount = Value
        End Set
    End Property

    Public Property Periodicity() As enuPeriodicity

        Get
            Dim sReturn As String = String.Empty
            Try
                Periodicity = mnPeriodicity
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property

    Public Property Compression() As Integer

        Get
            Dim sReturn As String = String.Empty
            Try
                Compression = mnCompression
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Integer)
            mnCompression = Value
        End Set
    End Property


    ' -----------------------------------------------------------------------------
    Public Property CountText() As String
        Get
            Dim sReturn As String = String.Empty
            ' The format string groups thousands, e.g. 1234567 becomes "1,234,567", using the
            ' current culture's group separator.
            Try
                ' return the count as a display string with comma separators
                CountText = String.Format("{0:#,##0}", mnPassedCount)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As String)
            ' Non-numeric text is ignored and leaves the stored count unchanged.
            If IsNumeric(Value) Then
                mnPassedCount = Convert.ToInt32(Value)
            End If
        End Set
    End Property

    Public Property LastEdited() As Date
        Get
            Dim sReturn As String = String.Empty
            Try
                ' Only the date part is compared, so any unset value is replaced with the current
                ' time on first read and kept from then on; later reads return that same moment.
                If mdLastEdited.Date = Date.MinValue Then
                    mdLastEdited = Now
                End If
                LastEdited = mdLastEdited
                Exit Property
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Date)
            mdLastEdited = Value
        End Set
    End Property


    Public Property LastCalculated() As Date

        Get
            Dim sReturn As String = String.Empty
            Try
                ' Comparing a Date with Nothing tests against the default date. An unset value is
                ' replaced with the current time and stored, so the first read fixes the
                ' timestamp.
                If mdLastCalculated = Nothing Then
                    mdLastCalculated = Now
                End If
                LastCalculated = mdLastCalculated
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
        Set(ByVal Value As Date)
            mdLastCalculated = Value
        End Set
    End Property

    ' -------------------------------------------------------------------------------------
    ' Function checks to see if a list contains any technical formulas or quote based rules (i.e. Open > 3)
    Public ReadOnly Property ContainsTechnicalFormulas() As Boolean
        Get
            ' walk thru the rules to see if any technical formulas are used
            Dim sReturn As String = String.Empty
            Try
                Dim oRule As CCriteriaRule
                ' Stops at the first rule that is a technical formula or a quote-based range rule.
                ' Evaluate uses the answer to choose between per-symbol formula evaluation in
                ' memory and pure SQL counting.
                For Each oRule In CriteriaRules
                    If (oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula) OrElse IsQuoteBasedRule(oRule) Then
                        ContainsTechnicalFormulas = True
                        Exit Property
                    End If
                Next
                ContainsTechnicalFormulas = False
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property

    'New name convention due to new "system level" list lookup requirements
    Public Shared Function BuildListShortName(ByVal nId As Integer) As String
        Dim sReturn As String = String.Empty
        Try
            ' Mirrors ListShortName for numeric IDs: -12 gives "LIST_U12" and 7 gives "LIST_7".
            ' Math.Abs throws an OverflowException for Integer.MinValue, which lands in the
            ' handler.
            If nId < 0 Then
                BuildListShortName = "LIST_U" & Math.Abs(nId).ToString
            Else
                BuildListShortName = "LIST_" & nId.ToString
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    Public Function IsValidListName(ByVal sNewValue As String) As Boolean
        Dim sReturn As String = String.Empty
        Try
            ' The only rule enforced is a non-empty string. Both the ListName and VTGroupName
            ' setters rely on it.
            IsValidListName = sNewValue.Length > 0
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function


    Public Function AddList(ByVal oSymbolList As CSymbolList) As CSymbolList
        Dim sReturn As String = String.Empty
        Try
            ' Lists creates the child collection when needed. The same object that was passed in
            ' is returned, so the caller can keep working with the added child.
            Call Lists.AddList(oSymbolList)
            AddList = oSymbolList
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function


    Public Sub AddStartListID(ByVal sListID As String)
        ' -----------------------------------------------------------------------------
        Dim sReturn As String = String.Empty
        Try
            ' Appends without checking for duplicates, unlike AddStartList and AddStaticSymbol.
            StartListIDs.Add(sListID)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try

    End Sub

    Public Function AddStartList(ByVal oSymbolList As CSymbolList) As Boolean
        ' -----------------------------------------------------------------------------
        Dim sReturn As String = String.Empty
        Try
            ' Reading StartLists here also creates moStartLists before the direct call below uses
            ' it. A list already present, as judged by the collection's Contains, is not added
            ' twice and the function reports False.
            If StartLists.Contains(oSymbolList) Then
                AddStartList = False
                Exit Function
            End If
            moStartLists.AddList(oSymbolList)
            AddStartList = True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    ' -----------------------------------------------------------------------------
    Public Function DeleteStartList(ByVal oSymbolList As CSymbolList) As Boolean
        Dim sReturn As String = String.Empty
        Try
            ' Returns whatever the collection's Remove reports, so removing a list that was never
            ' added gives that method's failure value.
            DeleteStartList = StartLists.Remove(oSymbolList)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    ' -----------------------------------------------------------------------------
    Public Function AddStaticSymbol(ByVal sStaticSymbol As String) As Boolean
        Dim sReturn As String = String.Empty
        Try
            Dim sSymbol As String
            ' The linear scan over the keys catches duplicates and returns False, where
            ' SortedList.Add would throw an ArgumentException for an existing key.
            For Each sSymbol In StaticSymbols.Keys
                If sSymbol = sStaticSymbol Then
                    AddStaticSymbol = False
                    Exit Function
                End If
            Next
            StaticSymbols.Add(sStaticSymbol, sStaticSymbol)
            AddStaticSymbol = True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function
    ' -----------------------------------------------------------------------------
    Public Function DeleteStaticSymbol(ByVal sStaticSymbol As String) As Boolean
        Dim sReturn As String = String.Empty
        Try
            Dim sSymbol As String
            ' Removes by key only after the scan finds an equal key, so deleting a symbol that is
            ' absent returns False without touching the list.
            For Each sSymbol In StaticSymbols.Keys
                If sSymbol = sStaticSymbol Then
                    moStaticSymbols.Remove(sStaticSymbol)
                    DeleteStaticSymbol = True
                    Exit Function
                End If
            Next
            DeleteStaticSymbol = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    ' -----------------------------------------------------------------------------
    Public Function GetNumOfSymbols(ByRef nNumSymbols As Integer) As Boolean
        Dim sReturn As String = String.Empty
        Try
            ' Counts with the raw SQLText rather than SQLTextActive. The function returns True
            ' only when at least one symbol matched.
            Call modDataGlobal.goDBCD.GetNumSymbolSQL(enuSymbolType.enuStock, SQLText, True, nNumSymbols)
            GetNumOfSymbols = (nNumSymbols > 0)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function
    '-----------------------------------------------------------------------------
    Public Function GetSymbols(ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer) As Boolean
        Dim sReturn As String = String.Empty
        Try
            Dim tSymbols() As CNSSymbol
            Dim nLoop As Integer, nCount As Integer
            Dim oSubGroup As CCustomGroup

            ' Static lists keep their symbols in custom-group files named after the list, not in
            ' the database. Each subgroup's name is copied into sSubGroup so the grouping survives
            ' the flattening.
            If IsStatic Then
                Dim oCustomGroupManager As New CCustomGroupManager
                Call oCustomGroupManager.Initialize(modAppUtils.AppPath & "\My Symbols\" & CFileDatabase.SymbolToFile(msListName))
                ' ReDim with upper bound 100 gives 101 slots to start with.
                ReDim atSymbols(100)
                nNumSymbols = 0
                For Each oSubGroup In oCustomGroupManager.Groups.Values
                    nCount = oSubGroup.GetSymbols(tSymbols)

                    For nLoop = 0 To nCount - 1
                        ' Grows in steps of 100 when full: after 101 symbols the upper bound
                        ' becomes 201, leaving room for 100 more.
                        If nNumSymbols >= atSymbols.Length Then
                            ReDim Preserve atSymbols(nNumSymbols + 100)
                        End If
                        With atSymbols(nNumSymbols)
                            .sSymbol = tSymbols(nLoop).Symbol
                            .sCountry = tSymbols(nLoop).Country
                            .sExchange = tSymbols(nLoop).Exchange
                            .nType = tSymbols(nLoop).SymbolType
                            .sSubGroup = oSubGroup.Name
                        End With
                        nNumSymbols = nNumSymbols + 1
                    Next
                Next
                ' Trims to the exact count, e.g. 150 symbols leaves indices 0 to 149. With no
                ' symbols the upper bound becomes -1, an empty array, and the function returns
                ' False.
                If nNumSymbols <> atSymbols.Length Then
                    ReDim Preserve atSymbols(nNumSymbols - 1)
                End If
                GetSymbols = (nNumSymbols > 0)
            Else
                ' Non-static lists are read from the database using the raw SQLText, so inactive
                ' symbols are not filtered out here, unlike GetSymbolsUsedInVb60.
                Call modDataGlobal.goDBCD.GetSymbolListSQL("US", enuSymbolType.enuStock, SQLText, True, atSymbols, nNumSymbols)
                GetSymbols = (nNumSymbols > 0)
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    '-----------------------------------------------------------------------------
    'In order to maintain the use of the 
    '	Call goDBCD.GetSymbolListSQL("US", enuStock, SQLText, True, atSymbols, nNumSymbols)
    'which in the vb6 code base VTLocal.dlls the atSymbols type was the structure tSymbol, now 
    'TypeSymbol is derived from the structure tSymbol. This routine is just a wrapper routine that 
    'stripsout the extra items in the the TypeSymbols structure such as Classification, MG_IG2, etc...
    'This allows for minimum changes to this costly (time to debug) vital piece of code.
    Public Function GetSymbolsUsedInVb60(ByRef atTSymbols() As tSymbol, ByRef nNumSymbols As Integer) As Boolean
        Dim sReturn As String = String.Empty
        Try
            Dim nLoop As Integer, nCount As Integer
            Dim oSubGroup As CCustomGroup
            Dim tCNSSymbols() As CNSSymbol
            Dim atSymbols() As TypeSymbol
            Dim sSQLQuery As String

            ' Same file-based read as GetSymbols, filling the older tSymbol layout directly with
            ' the same growth and trimming.
            If IsStatic Then
                Dim oCustomGroupManager As New CCustomGroupManager
                Call oCustomGroupManager.Initialize(modAppUtils.AppPath & "\My Symbols\" & CFileDatabase.SymbolToFile(msListName))
                ReDim atTSymbols(100)
                nNumSymbols = 0
                For Each oSubGroup In oCustomGroupManager.Groups.Values
                    nCount = oSubGroup.GetSymbols(tCNSSymbols)

                    For nLoop = 0 To nCount - 1
                        If nNumSymbols >= atTSymbols.Length Then
                            ReDim Preserve atTSymbols(nNumSymbols + 100)
                        End If
                        With atTSymbols(nNumSymbols)
                            .sSymbol = tCNSSymbols(nLoop).Symbol
                            .sCountry = tCNSSymbols(nLoop).Country
                            .sExchange = tCNSSymbols(nLoop).Exchange
                            .nSymbolType = tCNSSymbols(nLoop).SymbolType
                            .sSubGroup = oSubGroup.Name
                        End With
                        nNumSymbols = nNumSymbols + 1
                    Next
                Next
                If nNumSymbols <> atTSymbols.Length Then
                    ReDim Preserve atTSymbols(nNumSymbols - 1)
                End If
                GetSymbolsUsedInVb60 = (nNumSymbols > 0)
            Else
                ' A fundamental-field sort rule reads its value straight from a Symbols column.
                ' Every other case, including no sort rule, takes the value from the
                ' ScanSortValues rows that CalcSortCriteriaValues stores for this list.
                If (SortCriteria IsNot Nothing) AndAlso (SortCriteria.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalField) Then
                    ' Placeholders: {0} the rule text as the value column, {1} SQLTextActive as
                    ' the filter, {2} the rule's field short name as the sort column, and {3}
                    ' SortOrder. Rows are ordered by group name, then by value, then by symbol.
                    Dim strSqlScan As String = "SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Name] AS [Name], [Symbols].[Country] AS [Country], " & _
                        "[Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [IndustryGroups].[GroupName] AS [GroupName], [Symbols].[{0}] AS [Value], Classification, OmniDataClass, MGSECT, MG_IG2, MG_IG3 " & _
                        "FROM ([Symbols] LEFT JOIN [IndustryGroups] ON [Symbols].[MG_IG3] = [IndustryGroups].[GroupId]) " & _
                        "WHERE ({1}) " & _
                        "ORDER BY [GroupName] ASC, [Symbols].[{2}] {3}, [Symbols].[Symbol] ASC"
                    sSQLQuery = String.Format(strSqlScan, SortCriteria.RuleText, SQLTextActive, SortCriteria.FieldShortName, SortOrder)
                Else
                    ' The LEFT JOIN keeps symbols that have no stored sort value; their Value is
                    ' NULL and they sort by group and symbol only.
                    sSQLQuery = String.Format("SELECT [Symbols].[Symbol] AS [Symbol], [Symbols].[Name] AS [Name], [Symbols].[Country] AS [Country], " & _
                        "[Symbols].[Exchange] AS [Exchange], [Symbols].[Type] AS [Type], [IndustryGroups].[GroupName] AS [GroupName], [ScanSortValues].[Value] AS [Value], Classification, OmniDataClass, MGSECT, MG_IG2, MG_IG3 " & _
                        "FROM ([Symbols] LEFT JOIN [IndustryGroups] ON [Symbols].[MG_IG3] = [IndustryGroups].[GroupId]) LEFT JOIN [ScanSortValues] ON ([Symbols].[Symbol] = [ScanSortValues].[Symbol] AND [ScanSortValues].[ListId] = {0}) " & _
                        "WHERE ({1}) " & _
                        "ORDER BY [GroupName] ASC, [Value] {2}, [Symbols].[Symbol] ASC", ListID, SQLTextActive, SortOrder)
                End If
                ' Unlike GetSymbols, this path passes a complete SELECT and filters on
                ' SQLTextActive, so inactive symbols are excluded.
                Call modDataGlobal.goDBCD.GetSymbolListFullSQL("US", enuSymbolType.enuStock, sSQLQuery, atSymbols, nNumSymbols)

                ' Copies only the fields tSymbol shares with TypeSymbol. The loop follows the
                ' returned array's length rather than nNumSymbols.
                ReDim atTSymbols(atSymbols.Length - 1)
                For nLoop = 0 To atSymbols.Length - 1
                    atTSymbols(nLoop).nSymbolType = atSymbols(nLoop).nType
                    atTSymbols(nLoop).sCountry = atSymbols(nLoop).sCountry
                    atTSymbols(nLoop).sExchange = atSymbols(nLoop).sExchange
                    atTSymbols(nLoop).sGroup = atSymbols(nLoop).sGroup
                    atTSymbols(nLoop).sName = atSymbols(nLoop).sName
                    atTSymbols(nLoop).sSector = atSymbols(nLoop).sSector
                    atTSymbols(nLoop).sSubGroup = atSymbols(nLoop).sSubGroup
                    atTSymbols(nLoop).sSymbol = atSymbols(nLoop).sSymbol
                Next
                GetSymbolsUsedInVb60 = (nNumSymbols > 0)
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    '-----------------------------------------------------------------------------
    'NOTE: assumes list is already sorted
    Public Function GetSymbolsMinMaxGroup(ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer, ByVal nMinGroup As Integer, ByVal nMaxGroup As Integer) As Boolean
        Dim sReturn As String = String.Empty
        Dim nNumKept As Integer
        Try
            ' On success the array is grouped by sSubGroup in the order GetSymbolsUsedInVb60
            ' returns it, which is what the group counting below relies on.
            If Not GetSymbolsUsedInVb60(atSymbols, nNumSymbols) Then
                GetSymbolsMinMaxGroup = False
                Exit Function
            End If

            ' With both limits zero, the unfiltered list is returned as is.
            If nMinGroup = 0 AndAlso nMaxGroup = 0 Then
                GetSymbolsMinMaxGroup = True
                Exit Function
            End If

            Dim tSymbols() As tSymbol
            ' Holds the running total of symbols seen per subgroup. After the first pass it holds
            ' each subgroup's full size, not the number kept.
            Dim oCount As New Dictionary(Of String, Integer)(100)
            Dim nCount As Integer
            Dim nLoop As Integer

            'we need to use the count of symbols from the original list
            ReDim tSymbols(nNumSymbols)
            ' Example with nMaxGroup 3 and nMinGroup 3: group A has 5 symbols and group B has 2.
            ' The first pass keeps A1 to A3, B1 and B2, with totals A=5 and B=2. The second pass
            ' drops B because 2 is below 3, leaving three symbols.
            For nLoop = 0 To nNumSymbols - 1
                ' count how many symbols we have in groups
                If oCount.ContainsKey(atSymbols(nLoop).sSubGroup) Then
                    ' A Dictionary entry cannot be updated by Add, so the old count is read and
                    ' removed here, then re-added with the new value at the end of the iteration.
                    nCount = oCount(atSymbols(nLoop).sSubGroup)
                    oCount.Remove(atSymbols(nLoop).sSubGroup)
                Else
                    nCount = 0
                End If
                nCount = nCount + 1

                ' up to nMaxGroup symbols are allowed for in a group
                If (nMaxGroup <= 0) Or (nCount <= nMaxGroup) Then
                    ' A limit of zero or less disables the cap, so every symbol is kept.
                    tSymbols(nNumKept) = atSymbols(nLoop)
                    nNumKept = nNumKept + 1
                End If

                oCount.Add(atSymbols(nLoop).sSubGroup, nCount)
            Next

            ' at least nMinGroup symbols have to be in a group
            nNumSymbols = 0
            ' The minimum is tested against each subgroup's full size from the first pass, not
            ' against how many of its symbols survived the cap.
            For nLoop = 0 To nNumKept - 1
                nCount = oCount(tSymbols(nLoop).sSubGroup)
                If (nMinGroup <= 0) Or (nCount >= nMinGroup) Then
                    ' Survivors are packed back into the caller's array from index zero without
                    ' resizing it; only the first nNumSymbols entries are valid afterwards.
                    atSymbols(nNumSymbols) = tSymbols(nLoop)
                    nNumSymbols = nNumSymbols + 1
                End If
            Next
            ' Returns False when the filters removed every symbol, even though the underlying list
            ' had symbols.
            GetSymbolsMinMaxGroup = nNumSymbols > 0
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    Public Function GetDBFieldsUsed(ByRef asFields() As String) As Integer
        Dim sReturn As String = String.Empty
        Dim nRuleIndex As Integer, nSortIndex As Integer
        Try
            'Build the asFields based on CriteriaRules
            Dim sFieldName As String
            ' Collects the field short name of every rule that is neither blank nor a technical
            ' formula, in rule order and without removing duplicates.
            For nRuleIndex = 0 To CriteriaRules.Count - 1
                With CriteriaRules(nRuleIndex)
                    'if it is a fundamental field and has a field short name
                    'add it to the list
                    If (.CriteriaRuleType <> enuCriteriaRuleType.enuBlank) And (.CriteriaRuleType <> enuCriteriaRuleType.enuTechnicalFormula) Then
                        sFieldName = .FieldShortName
                        If sFieldName.Length <> 0 Then
                            ' The array grows by one slot per field. If no field is found and the
                            ' list is query-based, the array is left untouched and the function
                            ' returns 0.
                            ReDim Preserve asFields(nSortIndex)
                            asFields(nSortIndex) = sFieldName
                            nSortIndex = nSortIndex + 1
                        End If
                    End If
                End With
            Next

            ' Non-query lists also need their own result column, e.g. "LIST_7", among the fields
            ' used.
            If Not IsQueryBased Then
                ReDim Preserve asFields(nSortIndex)
                asFields(nSortIndex) = ListShortName
                nSortIndex = nSortIndex + 1
            End If
            GetDBFieldsUsed = nSortIndex
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function


    ' --------------------------------------------------------------------------------------------------------------
    Public Function Compile(ByRef sErrors As String) As Boolean
        Dim sReturn As String = String.Empty
        Try
            ' Passing -1 as the rule index selects the sort-rule reporting mode of ReformatErrors,
            ' so errors come back under the sort-criteria heading.
            Compile = Compile(sErrors, -1, False, False)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    ' --------------------------------------------------------------------------------------------------------------
    Public Function Compile(ByRef sErrors As String, ByVal nCurrentRuleIndex As Integer, ByRef bCurrentRuleFailed As Boolean, ByRef bSortRuleFailed As Boolean) As Boolean
        ' Writes one formula file per technical or quote-based rule, plus one for a technical sort
        ' rule. It parses the other rules as script, then compiles the formula files. Success
        ' needs every script parse to pass and sErrors to be empty after ReformatErrors.
        Dim sReturn As String = String.Empty
        Try
            ' Tracks script-parse failures only; errors from the formula compiler arrive through
            ' sErrors and are judged at the end.
            Dim bOK As Boolean = True
            ' Makes sure DeleteAllTechnicalFormulaLists runs at most once, and only when at least
            ' one rule or the sort rule needs a formula file.
            Dim bTechnicalInitialized As Boolean = False
            Dim oRule As CCriteriaRule
            Dim nIndex As Integer
            Dim sFormula As String
            sErrors = ""

            ' delete this list (i.e. passed list files) in case compile fails
            goTechnicalScans.DeleteList(Me)

            ' Every rule is visited even after a failure, so sErrors collects a complete error
            ' list.
            For nIndex = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules(nIndex)
                If (oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula) OrElse IsQuoteBasedRule(oRule) Then
                    If Not bTechnicalInitialized Then
                        goTechnicalScans.DeleteAllTechnicalFormulaLists()
                        bTechnicalInitialized = True
                    End If
                    ' Technical rules use their text as written. Quote-based range rules get a
                    ' formula generated from their bounds by BuildQuoteRuleFormula.
                    If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula Then
                        sFormula = oRule.RuleText
                    Else
                        sFormula = BuildQuoteRuleFormula(oRule)
                    End If
                    ' The file suffix is the one-based rule position: the third rule (index 2) is
                    ' saved as ListFileName_3. Evaluate and ReformatErrors rebuild the same name.
                    Call goTechnicalScans.SaveFormulaToVBAPath(ListFileName, True, ListFileName & "_" & (nIndex + 1).ToString, sFormula)
                Else
                    ' not a technical formula -> parse as script
                    If Not goFundamentalScans.ParseScript(oRule, sErrors) Then
                        bOK = False
                    End If
                End If
            Next

            ' compile sorting criteria even if a rule compile failed (to get a complete error list)
            oRule = moSortCriteria
            ' A technical or quote-based sort rule with blank text writes no file. The sort
            ' formula is taken from RuleText as is, without BuildQuoteRuleFormula.
            If Not (oRule Is Nothing) Then
                If (oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula) OrElse IsQuoteBasedRule(oRule) Then
                    ' a technical formula could be defined. Check:
                    If oRule.RuleText.Trim() <> String.Empty Then
                        ' a technical formula defined
                        If Not bTechnicalInitialized Then
                            goTechnicalScans.DeleteAllTechnicalFormulaLists()
                            bTechnicalInitialized = True
                        End If
                        sFormula = oRule.RuleText
                        Call goTechnicalScans.SaveFormulaToVBAPath(ListFileName, False, ListFileName & "_Sort_1", sFormula)
                    End If
                ElseIf Not goFundamentalScans.ParseScript(oRule, sErrors) Then
                    bOK = False
                End If
            End If

            ' compile the technical formulas
            If bTechnicalInitialized Then
                ' The compiler runs only when some formula file was written in this call.
                Call goTechnicalScans.Compile(ListFileName, sErrors)
            End If

            ' ReformatErrors rewrites sErrors in place and reports whether the rule it focuses on
            ' failed. A negative index sets bSortRuleFailed and any other index sets
            ' bCurrentRuleFailed.
            If sErrors.Length > 0 Then
                If nCurrentRuleIndex < 0 Then
                    bSortRuleFailed = ReformatErrors(sErrors, nCurrentRuleIndex)
                Else
                    bCurrentRuleFailed = ReformatErrors(sErrors, nCurrentRuleIndex)
                End If
            End If

            ' Success needs every script parse to pass and no error text left after reformatting;
            ' the Nothing test covers a parser that set sErrors to Nothing.
            Compile = bOK AndAlso (sErrors Is Nothing OrElse sErrors.Length = 0)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    ''' <summary>
    ''' Only static lists are rewritten: the symbols are regrouped by sSubGroup and saved through
    ''' CCustomGroupManager, and the list's Count becomes nNumSymbols.
    ''' </summary>
    Public Sub UpdateSymbols(ByRef atSymbols() As tSymbol, ByVal nNumSymbols As Integer)
        ' this subroutine is used to update static symbols in file or in customlist

        ' convert the symbols to CNSSymbols and save the static symbol list files
        Dim sReturn As String = String.Empty
        Dim oSymbol As CNSSymbol

        Try

            ' Other list types keep their symbols in the database, so the call returns without
            ' changes.
            If Not IsStatic Then
                Exit Sub
            End If

            Dim oCustomGroupManager As New CCustomGroupManager
            ' The file is located by ListName, the same path that GetSymbols and
            ' GetSymbolsUsedInVb60 read from.
            Call oCustomGroupManager.Initialize(modAppUtils.AppPath & "\My Symbols\" & CFileDatabase.SymbolToFile(ListName))
            ' Existing groups are cleared first, so the saved file holds exactly the symbols
            ' passed in.
            Call oCustomGroupManager.RemoveAllGroups(False)
            Count = nNumSymbols

            ' With no symbols the groups stay cleared and only the symbol count is updated; Save
            ' is not called on this path.
            If nNumSymbols = 0 Then
                Call oCustomGroupManager.UpdateSymbolsCount()
                Return
            End If


            Dim nLoop As Integer
            For nLoop = 0 To nNumSymbols - 1
                With atSymbols(nLoop)
                    ' The subgroup text serves as both key and display name of the group, and each
                    ' distinct value creates one group.
                    If Not oCustomGroupManager.GroupExists(.sSubGroup) Then
                        Call oCustomGroupManager.AddGroup(.sSubGroup, .sSubGroup)
                    End If
                    oSymbol = New CNSSymbol(.sSymbol, .sCountry, .sExchange, .nSymbolType)
                    Call oCustomGroupManager.Groups(.sSubGroup).AddSymbol(oSymbol)
                End With
            Next

            ' Nothing is persisted until this Save; an exception earlier in the loop leaves the
            ' file as it was before the call.
            oCustomGroupManager.Save()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Sub


    ''' <summary>
    ''' Reformats the raw compiler output so that only lines for this list's formula files remain,
    ''' grouped under readable headings. It returns True when the rule in focus, or the sort rule
    ''' for a negative index, produced errors.
    ''' </summary>
    Private Function ReformatErrors(ByRef sErrors As String, ByVal nCurrentRuleIndex As Integer) As Boolean
        Dim bReturn As Boolean
        Dim nIndex As Integer, nErrorIndex As Integer, sHeading As String
        Dim sRuleErrors As String = ""
        Dim sSortErrors As String = ""
        Dim sTemp As String
        Dim asErrors() As String

        ' The file name must occur after the first character, as it does after a "FileName: "
        ' heading. Otherwise every error is discarded and the function reports no failure.
        If sErrors.IndexOf(ListFileName) < 1 Then
            ' no error report to be added
            sErrors = ""
            Return False
        End If
        ' Lines are split on CR LF, and each error is expected on a line of its own that begins
        ' with its file heading.
        asErrors = Split(sErrors, vbCrLf)
        sErrors = ""

        ' Rule mode: errors for the rule in focus go to sRuleErrors, and errors for every other
        ' rule go to sSortErrors under numbered headings.
        If nCurrentRuleIndex >= 0 Then
            ' report errors of the criteria rule failed
            For nIndex = 0 To CriteriaRules.Count - 1
                ' The ".TXT" suffix keeps rule 1's heading from matching rule 10's lines, because
                ' "S_1.TXT" is not a prefix of "S_10.TXT".
                sHeading = "FileName: " & ListFileName & "_" & (nIndex + 1).ToString & ".TXT"
                ' Reset for each rule so that each rule's block gets its heading once, before its
                ' first matching line.
                bReturn = True
                For nErrorIndex = 0 To asErrors.Length - 1
                    ' For ListFileName "S" and focus index 1, the line "FileName: S_2.TXT; msg"
                    ' becomes a tab followed by "msg" under "The current Criteria Rule:", while a
                    ' line for S_1.TXT goes under "Criteria Rule #1:".
                    If asErrors(nErrorIndex).StartsWith(sHeading) Then
                        If nCurrentRuleIndex = nIndex Then
                            If bReturn Then
                                If sRuleErrors.Length > 0 Then
                                    sRuleErrors = sRuleErrors & vbNewLine
                                End If
                                sRuleErrors = sRuleErrors & "The current Criteria Rule:" & vbNewLine
                                bReturn = False
                            End If
                            sTemp = asErrors(nErrorIndex)
                            sRuleErrors = sRuleErrors & sTemp.Replace(sHeading & "; ", vbTab) & vbNewLine
                        Else
                            If bReturn Then
                                If sSortErrors.Length > 0 Then
                                    sSortErrors = sSortErrors & vbNewLine
                                End If
                                sSortErrors = sSortErrors & String.Format("Criteria Rule #{0}:{1}", (nIndex + 1).ToString, vbNewLine)
                                bReturn = False
                            End If
                            sTemp = asErrors(nErrorIndex)
                            sSortErrors = sSortErrors & sTemp.Replace(sHeading & "; ", vbTab) & vbNewLine
                        End If
                    End If
                Next
            Next
        Else
            ' report errors of the sort criteria failure
            sHeading = "FileName: " & ListFileName & "_Sort_1.TXT"
            ' Sort mode looks only at the ListFileName_Sort_1.TXT heading, and rule errors are
            ' dropped from the result.
            bReturn = True
            For nErrorIndex = 0 To asErrors.Length - 1
                If asErrors(nErrorIndex).StartsWith(sHeading) Then
                    If bReturn Then
                        If sRuleErrors.Length > 0 Then
                            sRuleErrors = sRuleErrors & vbNewLine
                        End If
                        sRuleErrors = sRuleErrors & "The sort criteria rule:" & vbNewLine
                        bReturn = False
                    End If
                    sTemp = asErrors(nErrorIndex)
                    sRuleErrors = sRuleErrors & sTemp.Replace(sHeading & "; ", vbTab) & vbNewLine
                End If
            Next
        End If

        ' When nothing matched, sErrors ends up empty, which Compile treats as success.
        If sRuleErrors.Length > 0 Or sSortErrors.Length > 0 Then
            sErrors = "The following compile errors occured during calculation:" & vbCrLf & vbCrLf
            If sRuleErrors.Length > 0 Then
                sErrors = sErrors & sRuleErrors
            End If
            If sSortErrors.Length > 0 Then
                sErrors = sErrors & sSortErrors
            End If
            ' Global compile errors are appended only when this list had errors of its own and the
            ' global code is not compiled, since they may be the cause.
            If Not goIDE.GlobalCompiled() Then
                If goIDE.GlobalErrorString().Length > 0 Then
                    sErrors = sErrors & vbCrLf & vbCrLf & "The following are global compile errors that could be preventing the current List" & vbCrLf & "from successfully compiling:" & vbCrLf & vbCrLf
                    sErrors = sErrors & goIDE.GlobalErrorString
                End If
            End If
        Else
            sErrors = ""
        End If

        sErrors = TL(sErrors)
        ' The return value reflects only the rule in focus; errors in other rules do not make it
        ' True.
        Return sRuleErrors.Length > 0
    End Function

    Public ReadOnly Property IsAnalyzable() As Boolean
        Get
            Dim sReturn As String = String.Empty
            Try
                ' Static lists ("U") and custom groups ("G") fail this test, so Evaluate returns
                ' at once for them.
                If mcBasedOn = "F" OrElse mcBasedOn = "D" OrElse mcBasedOn = "M" Then
                    IsAnalyzable = True
                Else
                    IsAnalyzable = False
                End If
                Exit Property
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

            End Try
        End Get
    End Property
    ''' <summary>
    ''' Fills this list's result column for the symbols that pass all rules and stores the count.
    ''' Query-based lists only count matching active symbols. Lists with technical rules filter in
    ''' memory, symbol by symbol. All others count and flag through SQL.
    ''' </summary>
    Public Function Evaluate() As Boolean
        Dim sReturn As String = String.Empty

        ' Assumption: the VBA "files" have already been compiled
        Dim atSymbols() As TypeSymbol  'This empty array necessary to satisfy next function call
        Dim oSymbol As TypeSymbol

        Dim sConcatSQLText As String
        Dim nSymbolIndex As Integer, nRuleIndex As Integer
        Dim nIndex As Integer, nCount As Integer
        Dim oRule As CCriteriaRule, tStart As Long, nNumSymbols As Integer
        Dim oList As CSymbolList
        Dim nTechnicalCount As Integer

        Dim oStrings As Specialized.StringCollection
        Dim tSaveStart As Long
        Dim sSaveListSqlText As String = Nothing

        Dim sSQLTextConcat As String = Nothing, sSQLExecute As String, sRuleSQLText As String = Nothing
        Try
            ' Non-analyzable lists report success without touching the database, the stored count
            ' or the sort values.
            If Not IsAnalyzable Then
                Evaluate = True
                Exit Function
            End If
            tStart = Now.Ticks()

            ' The count is zeroed first, so an early exit below leaves zero in memory.
            mnPassedCount = 0
            Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuStock)

            Call goSymbolListManager.ResetListDBField(Me, True)

            ' Query-based lists need no rule evaluation: the count is the number of active symbols
            ' matching their SQLText.
            If IsQueryBased Then
                ' An empty clause would produce invalid SQL, so the count stays zero and only the
                ' stored total is updated.
                If SQLText = "" Then
                    GoTo JustCount
                End If

                'build the query statement
                sSQLExecute = "SELECT Count(Symbol) FROM [Symbols] WHERE " & SQLTextActive
                'execute the query statement
                mnPassedCount = oDB.ExecuteScalar(sSQLExecute)
            Else
                ' Per-rule pass counts are rebuilt on every evaluation.
                For Each oRule In CriteriaRules
                    oRule.SymbolCount = 0
                Next oRule

                ' Without start lists there are no candidates. The function returns before the
                ' total in the Lists table or the sort values are updated.
                If StartLists.Count = 0 Then
                    Evaluate = True
                    Exit Function
                End If

                ' Formula rules cannot run in SQL, so the candidate symbols are loaded into memory
                ' once and filtered rule by rule. Symbols that fail a rule are removed before the
                ' next rule runs.
                If ContainsTechnicalFormulas Then
                    ' evaluate the different rules ignoring the overhead of a db-hit each time. Since we save the
                    ' time on data base hits, we should save the key values in data structures for fast access, too,
                    ' since they get checked several times for each VBA-based rule and each symbol.
                    tSaveStart = Now.Ticks
                    ' Candidates from all start lists merged by symbol text; when two start lists
                    ' share a symbol, the first one's record is kept.
                    Dim symbols As SortedList = New SortedList(5000) ' stores symbols passing the rules (key='Symbol', value=TypeSymbol)
                    Dim oSymbolsFailed As SortedList = New SortedList(5000) ' stores symbols failing a rule (key='Symbol', value=TypeSymbol)
                    Dim symbolsFailedNotPassed As SortedList = New SortedList(2000)
                    ' This table caches the per-anchor results of the current
                    ' rule, both passes and failures. It is cleared at the start of every
                    ' technical rule, because results differ between formulas.
                    Dim listAnchorResults As SortedList = New SortedList(300) ' stores anchor symbols and their rule results (key='anchor symbol', value=true/false)
                    oStrings = New Specialized.StringCollection
                    ' find the set of symbols evaluated by the SQL and copy them in Lists
                    For Each oList In StartLists
                        ' Start lists that yield no symbols also add nothing to the combined SQL
                        ' text.
                        If oList.GetSymbols(atSymbols, nNumSymbols) Then
                            For nIndex = 0 To nNumSymbols - 1
                                If Not symbols.Contains(atSymbols(nIndex).sSymbol) Then
                                    symbols.Add(atSymbols(nIndex).sSymbol, atSymbols(nIndex))
                                End If
                            Next
                            ' The start list clauses are joined with OR in start-list order for
                            ' use by SQL rules later on.
                            sConcatSQLText = sConcatSQLText & oList.SQLText & " OR "
                        End If
                    Next

                    ' No candidates means nothing can pass. The function returns success before
                    ' the stored total and the sort values are updated.
                    If symbols.Count = 0 Then
                        ' no symbols to scan -> quit with success
                        Evaluate = True
                        Exit Function
                    End If

                    ' The candidate count before any rule is applied, passed to Evaluate2.
                    nCount = symbols.Count
                    ' remove last "or" and enclose in ()
                    sConcatSQLText = "(" & sConcatSQLText.Remove(sConcatSQLText.Length - 4, 4) & ")"

                    ' loop thru the rules for technical formula evaluation
                    For nRuleIndex = 0 To CriteriaRules.Count - 1
                        oRule = CriteriaRules(nRuleIndex)
                        ' The formula file opened here is the one Compile wrote for this rule
                        ' position, e.g. ListFileName_2 for the second rule.
                        If (oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula) OrElse IsQuoteBasedRule(oRule) Then
                            Dim oTechnical As CVBATechnicalFormula = New CVBATechnicalFormula(ListFileName & "_" & (nRuleIndex + 1).ToString)
                            ' Starts from zero because the loop above reset every rule's
                            ' SymbolCount.
                            nTechnicalCount = oRule.SymbolCount
                            ' save a count of all symbols passing or failing the technical rule
                            ' clear qualified rule key list for current rule
                            oStrings.Clear()
                            ' clear list of checked/removed qualified rule keys
                            listAnchorResults.Clear()

                            ' loop thru all the symbols that need to be tested for the technical formula
                            For Each oSymbol In symbols.Values
                                Dim bSymbolResult As Boolean
                                Dim oSymbolAnchor As TypeSymbol
                                ' A rule with an anchor symbol evaluates the formula on that
                                ' anchor, such as the symbol's index or sector, instead of on the
                                ' candidate itself.
                                If oRule.Symbol.Length <> 0 Then
                                    oSymbolAnchor = New TypeSymbol(oRule.Symbol, "", "", enuSymbolType.enuTypeUndefined)
                                    ' Special names such as $INDEX or $SECTOR are resolved from
                                    ' the candidate's own exchange, sector, group or subgroup
                                    ' first.
                                    If Not ResolveSpecialSymbol(oSymbolAnchor, oSymbol, oSymbolAnchor) Then
                                        ' try to use the result of the previous checked symbol with the same anchor symbol:
                                        If Not listAnchorResults.Contains(oSymbolAnchor.sSymbol) Then
                                            ' The cache is checked with the anchor text before
                                            ' general resolution, so resolution is skipped only
                                            ' when a result was already stored under that same
                                            ' text.
                                            If Not ResolveSymbol(oSymbolAnchor, oSymbol, oSymbolAnchor, True) Then
                                                ' symbol rule anchor resolution failed
                                                oSymbolAnchor.sSymbol = "" ' ignore symbol rule -> use empty string as failed Identifer
                                            End If
                                        End If
                                    End If
                                Else
                                    ' empty anchor -> no rule relation
                                    oSymbolAnchor.sSymbol = "" ' ignore symbol rule -> use empty string as failed Identifer
                                End If
                                'listed symbols failed?
                                If Not oSymbolsFailed.Contains(oSymbol.sSymbol) Then
                                    ' no, not failed, try passing the symbol rule
                                    If oSymbolAnchor.sSymbol.Length <> 0 Then
                                        ' Many candidates share one anchor, e.g. every NYSE stock
                                        ' anchored to $INDEX resolves to $NYA. The formula then
                                        ' runs once per anchor and the cached Boolean is reused
                                        ' for the rest.
                                        If listAnchorResults.Contains(oSymbolAnchor.sSymbol) Then
                                            ' previous (equal-anchored) symbol was evaluated -> use the result
                                            bSymbolResult = DirectCast(listAnchorResults(oSymbolAnchor.sSymbol), Boolean)
                                        Else
                                            ' Results are cached under the resolved anchor text,
                                            ' and the cache is cleared for each rule because
                                            ' results differ between formulas.
                                            bSymbolResult = goTechnicalScans.Evaluate(oSymbolAnchor, oTechnical)
                                            listAnchorResults.Add(oSymbolAnchor.sSymbol, bSymbolResult)
                                        End If
                                    Else
                                        ' no symbol anchor -> try to test the symbol with no anchor = evaluate it's content directly
                                        bSymbolResult = goTechnicalScans.Evaluate(oSymbol, oTechnical)
                                    End If

                                    ' Symbols that failed an earlier rule never reach this point,
                                    ' so the count covers only symbols still in play.
                                    If bSymbolResult Then
                                        ' symbol passed/successfully evaluated: add to success count
                                        nTechnicalCount = nTechnicalCount + 1
                                    Else
                                        ' The failure is recorded twice: in oSymbolsFailed so
                                        ' later rules skip the symbol, and in oStrings so it can
                                        ' be removed from the passing set once the loop over its
                                        ' values ends.
                                        oSymbolsFailed.Add(oSymbol.sSymbol, oSymbol)
                                        oStrings.Add(oSymbol.sSymbol)
                                    End If
                                End If
                            Next
                            ' Removal is deferred to here because the sorted list cannot change
                            ' while its Values are being enumerated.
                            For nSymbolIndex = 0 To oStrings.Count - 1
                                symbols.Remove(oStrings(nSymbolIndex))
                            Next
                            oRule.SymbolCount = nTechnicalCount
                            If Not (oTechnical Is Nothing) Then oTechnical.Dispose()
                        Else
                            ' not a technical formula -> use sql rule
                            If oRule.CriteriaRuleType <> enuCriteriaRuleType.enuBlank Then
                                ' SQL rules are applied by Evaluate2 to the in-memory sets, using
                                ' the conditions accumulated so far.
                                goFundamentalScans.Evaluate2(sConcatSQLText, nCount, oRule, symbols, oSymbolsFailed)
                                ' The rule's clause is appended so that later SQL rules see the
                                ' conjunction, e.g. "(a OR b)" becomes "(a OR b) AND (r1)".
                                sConcatSQLText = sConcatSQLText & " AND " & "(" & oRule.SQLText & ")"
                            End If
                        End If
                    Next nRuleIndex

                    Call TraceTiming(tSaveStart, String.Format("{0}: EVALUATE ONLY took ", msListName))

                    ' Whatever survived every rule is the result.
                    mnPassedCount = symbols.Count
                    If mnPassedCount > 0 Then
                        ' save the symbols that passed all rules to the database

                        tSaveStart = Now.Ticks

                        sSaveListSqlText = ""
                        For Each oSymbol In symbols.Values
                            ' Each symbol is quoted after SQLFixup and followed by a comma,
                            ' building an IN list.
                            sSaveListSqlText = sSaveListSqlText & "'" & modDBUtils.SQLFixup(oSymbol.sSymbol) & "',"
                            ' Once the text passes 4096 characters, the trailing comma is dropped
                            ' and an UPDATE is issued for that chunk, which keeps each statement
                            ' bounded however many symbols passed.
                            If sSaveListSqlText.Length > 4096 Then
                                ' chunk sql text size to 4k:
                                sSaveListSqlText = sSaveListSqlText.Remove(sSaveListSqlText.Length - 1, 1)
                                sSQLExecute = "UPDATE [Symbols] SET [" & ListShortName & "] =1 WHERE [Symbol] IN (" & sSaveListSqlText & ")"
                                Call oDB.Execute(sSQLExecute)
                                sSaveListSqlText = ""
                            End If
                        Next

                        ' Flushes the last partial chunk, which is never empty when at least one
                        ' symbol passed.
                        If sSaveListSqlText.Length > 0 Then
                            sSaveListSqlText = sSaveListSqlText.Remove(sSaveListSqlText.Length - 1, 1)
                            sSQLExecute = "UPDATE [Symbols] SET [" & ListShortName & "] =1 WHERE [Symbol] IN (" & sSaveListSqlText & ")"
                            Call oDB.Execute(sSQLExecute)
                        End If
                        Call TraceTiming(tSaveStart, String.Format("{0}: SAVE ONLY took ", msListName))
                    End If
                Else
                    ' now, that we have a single SQLText string = all OR'ed Start List SQL Texts, evaluate the rules in these lists.
                    ' otherwise we may not know which symbols passed the rules in a folder with multiple child lists.
                    For Each oList In StartLists
                        ' Each start list's clause is parenthesized before it is joined with OR,
                        ' so the start lists' own operators cannot bind across lists.
                        sSQLTextConcat = sSQLTextConcat & "(" & oList.SQLText & ") OR "
                    Next oList
                    ' Drops the trailing " OR " (four characters), e.g. "(a) OR (b) OR " becomes
                    ' "((a) OR (b))".
                    sSQLTextConcat = "(" & sSQLTextConcat.Remove(sSQLTextConcat.Length - 4, 4) & ")"
                    ' Only active symbols are evaluated.
                    sSQLTextConcat = "(" & sSQLTextConcat & " AND ([Status] = 'A'))"

                    If CriteriaRules.Count > 0 Then
                        For nRuleIndex = 0 To CriteriaRules.Count - 1
                            oRule = CriteriaRules.Item(nRuleIndex)
                            If oRule.CriteriaRuleType <> enuCriteriaRuleType.enuBlank Then
                                ' sRuleSQLText starts as Nothing, which String.Format renders as
                                ' empty text, so the first rule yields " AND (r1)", the second "
                                ' AND (r1) AND (r2)", and so on.
                                sRuleSQLText = String.Format("{0} AND ({1})", sRuleSQLText, oRule.SQLText)
                                ' Each rule's count is cumulative: rule 2 counts symbols passing
                                ' rules 1 and 2 within the start lists, which shows how many
                                ' survive at each step.
                                sSQLExecute = "SELECT Count(*) FROM [Symbols] WHERE (" & sSQLTextConcat & ")" & sRuleSQLText
                                oRule.SymbolCount = oDB.ExecuteScalar(sSQLExecute)
                            End If
                        Next
                    End If

                    ' Flags every active start-list symbol that passes all non-blank rules in a
                    ' single statement.
                    sSQLExecute = "UPDATE [Symbols] SET [" & ListShortName & "]=1 WHERE (" & sSQLTextConcat & ")" & sRuleSQLText
                    ' The value returned by Execute is taken as the passed count.
                    mnPassedCount = oDB.Execute(sSQLExecute)
                End If
            End If

JustCount:
            ' The count is stored with NumericToUS, and the unquoted ListID selects the row.
            sSQLExecute = "UPDATE [Lists] SET [TotalCount] =" & NumericToUS(mnPassedCount) & " WHERE [ListID] = " & ListID
            Call goSymbolListManager.DAOSystemLists.Execute(sSQLExecute)

            ' Recalculate the sort criteria values of scan resulting symbols:
            Call CalcSortCriteriaValues()

            Call TraceTiming(tStart, String.Format("{0}: ENTIRE EVALUATION took ", msListName))
            Evaluate = True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    Public Sub CalcSortCriteriaValues()
        Dim sReturn As String = String.Empty
        Dim atSymbols() As TypeSymbol
        Dim value As Single
        Dim nNumSymbols As Integer
        Try
            Dim nIndex As Integer
            Dim sSQL As String

            ' Without a sort rule there are no sort values to compute, and the ScanSortValues rows
            ' from an earlier run are left in place.
            If moSortCriteria Is Nothing Then
                Exit Sub
            End If
            ' Old values for this list are removed first, so a symbol that no longer passes keeps
            ' no stale sort value.
            sSQL = "DELETE * FROM [ScanSortValues] WHERE [ListId]=" & ListID

            Call goSymbolListManager.DAOSystemLists.Execute(sSQL)

            ' The evaluator opens the sort formula file that Compile writes under the name
            ' ListFileName_Sort_1.
            Dim oScan As CVBAFuncFloat = New CVBAFuncFloat(ListFileName & "_Sort_1")

            ' Symbols come from the list's own SQLText, which for custom lists selects the rows
            ' that Evaluate has just flagged in ListShortName.
            If Not GetSymbols(atSymbols, nNumSymbols) Then
                Exit Sub
            End If

            For nIndex = 0 To nNumSymbols - 1

                ' Only symbols whose formula evaluates successfully get a row; the others have
                ' NULL as Value in the LEFT JOIN of GetSymbolsUsedInVb60.
                If goTechnicalScans.Evaluate(atSymbols(nIndex), oScan, value) Then
                    sSQL = String.Format("INSERT INTO [ScanSortValues] ([ListId], [Symbol], [Value]) VALUES ({0},'{1}',{2})", ListID, modDBUtils.SQLFixup(atSymbols(nIndex).sSymbol), modDBUtils.NumericToUS(value))
                    Call goSymbolListManager.DAOSystemLists.Execute(sSQL)
                End If
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Sub

    Public Sub SaveCount(ByVal nCount As Integer)
        ' ------------------------------------------------------------------------------------------------
        Dim sReturn As String = String.Empty
        Try
            Dim sSQLExecute As String
            ' Updates memory before the database, so the in-memory count changes even if the
            ' UPDATE fails.
            mnPassedCount = nCount

            ' now save the count in the dabase
            sSQLExecute = "UPDATE [Lists] SET [TotalCount] =" & NumericToUS(mnPassedCount) & " WHERE [ListID] = " & ListID
            Call goSymbolListManager.DAOSystemLists.Execute(sSQLExecute)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Sub
    ' ------------------------------------------------------------------------------------------------
    Public Sub CopyTo(ByVal oList As CSymbolList, ByVal bAnalyzedOnly As Boolean)
        Dim sReturn As String = String.Empty
        Dim oSubList As CSymbolList

        Try
            ' Values are copied through the target's property setters, so their rules apply: an
            ' empty name is ignored by ListName, and BasedOn keeps the first character.
            oList.ListName = msListName
            oList.ListID = msListID
            oList.FolderID = msFolderID
            oList.FolderLookupID = msFolderLookupID
            oList.ParentListID = msParentListID
            oList.Description = msDescription
            oList.Script = msScript
            ' Reference objects such as the sort rule and the Symbols table are shared with the
            ' target, not duplicated. Criteria rules, start lists and static symbols are not among
            ' the values copied here.
            oList.SortCriteria = moSortCriteria
            oList.UpdateInterval = mnUpdateInterval
            oList.UpdatePeriodically = mbUpdatePeriodically
            oList.SQLText = msSQLText
            oList.IsDeletable = mbIsDeletable
            oList.IsEditable = mbIsEditable
            oList.IsViewable = mbIsViewable
            ' IsAnalyzed is assigned before IsAlwaysAnalyzed. If the target already had
            ' IsAlwaysAnalyzed set, this assignment is forced True by its setter.
            oList.IsAnalyzed = mbIsAnalyzed
            oList.IsAlwaysAnalyzed = mbIsAlwaysAnalyzed
            oList.IsQueryBased = mbIsQueryBased
            oList.BasedOn = mcBasedOn
            oList.Periodicity = mnPeriodicity
            oList.Compression = mnCompression
            oList.ListType = mnListType
            oList.LastEdited = mdLastEdited
            oList.LastCalculated = mdLastCalculated
            ' The private count field is set directly, bypassing the Count setter on the other
            ' instance.
            oList.mnPassedCount = mnPassedCount
            oList.Template = msTemplate
            oList.Symbols = moSymbols
            For Each oSubList In Lists
                ' With bAnalyzedOnly, a child is skipped only when neither it nor any list below
                ' it is analyzed, so an analyzed grandchild still brings along its unanalyzed
                ' parent.
                If bAnalyzedOnly Then
                    If Not (oSubList.IsAnalyzed) Then
                        If Not oSubList.IsAnyChildAnalyzed Then
                            'This child not analyzed, and no children of this child are analyzed either
                            'Don't copy this child list.
                            GoTo SkipSubList
                        End If
                    End If
                End If
                ' Each child is copied recursively into a fresh list built from the child's name,
                ' so the copied tree has its own nodes.
                Dim oSubListCopy As New CSymbolList(oSubList.ListName)
                oSubList.CopyTo(oSubListCopy, bAnalyzedOnly)
                oList.AddList(oSubListCopy)
SkipSubList:
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Sub

    Public Sub GetLists(ByVal colLists As CSymbolListCollection, ByVal bAnalyzedOnly As Boolean, ByVal sBasedOn As String)
        Dim sReturn As String = String.Empty
        Try
            Dim oSubList As CSymbolList
            For Each oSubList In Lists
                ' Collects matching lists from the whole subtree in depth-first pre-order, leaving
                ' out this list itself.
                If Not bAnalyzedOnly OrElse oSubList.IsAnalyzed Then
                    ' An empty sBasedOn matches every list; otherwise BasedOn is compared
                    ' case-insensitively, so "m" matches "M".
                    If sBasedOn = "" OrElse String.Compare(oSubList.BasedOn, sBasedOn, True) = 0 Then
                        colLists.AddList(oSubList)
                    End If
                End If
                ' Recursion runs for every child, including ones that failed the filters, so
                ' matching grandchildren of a non-matching child are still collected.
                oSubList.GetLists(colLists, bAnalyzedOnly, sBasedOn)
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)
        End Try
    End Sub


    Public Function FindListByID(ByVal sListID As String) As CSymbolList
        Dim sReturn As String = String.Empty
        Try
            Dim oList As CSymbolList
            Dim oReturn2 As CSymbolList
            ' Depth-first pre-order search: each child is checked before its own subtree, and the
            ' first match wins. Comparison is exact string equality on the ID.
            For Each oList In Lists
                If oList.ListID = sListID Then
                    FindListByID = oList
                    Exit Function
                Else
                    oReturn2 = oList.FindListByID(sListID)
                    If oReturn2 IsNot Nothing Then
                        FindListByID = oReturn2
                        Exit Function
                    End If
                End If
            Next
            FindListByID = Nothing
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    ' Checks ListID and list name in case of a multi level export file with custom scans.
    Public Function FindListByIDForImport(ByVal sListID As String, ByVal sListName As String) As CSymbolList
        Dim sReturn As String = String.Empty
        Try
            Dim oList As CSymbolList
            Dim oReturn2 As CSymbolList
            For Each oList In Lists
                ' Only the direct children must match both ID and name; the recursive call below
                ' searches deeper levels by ID alone.
                If oList.ListID = sListID AndAlso oList.ListName = sListName Then
                    FindListByIDForImport = oList
                    Exit Function
                Else
                    oReturn2 = oList.FindListByID(sListID)
                    If oReturn2 IsNot Nothing Then
                        FindListByIDForImport = oReturn2
                        Exit Function
                    End If
                End If
            Next
            FindListByIDForImport = Nothing
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    Public Function FindListByName(ByVal sListName As String) As CSymbolList
        Dim sReturn As String = String.Empty
        Try
            Dim oList As CSymbolList
            Dim oReturn2 As CSymbolList
            For Each oList In Lists
                ' Same depth-first order as FindListByID; the name comparison is exact and
                ' case-sensitive.
                If oList.ListName = sListName Then
                    FindListByName = oList
                    Exit Function
                Else
                    oReturn2 = oList.FindListByName(sListName)
                    If oReturn2 IsNot Nothing Then
                        FindListByName = oReturn2
                        Exit Function
                    End If
                End If
            Next
            FindListByName = Nothing
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    Public Sub SetDefaultProperties(ByVal nListType As enuListType)
        Dim sReturn As String = String.Empty
        Try
            ' Sets flags, counts and SQLText for a new list of the given type. ListName and ListID
            ' must already be set, because the defaults copy them into Description, ParentListID
            ' and SQLText.
            Select Case nListType
                Case enuListType.enuPairTrader
                    SetDefaultCustomListProperties()
                    ' Pair-trader lists take every custom-list default, then have their type
                    ' overridden, because the custom defaults set ListType to custom list.
                    ListType = enuListType.enuPairTrader
                Case enuListType.enuCustomList
                    SetDefaultCustomListProperties()
                ' Industry-group lists receive system-list defaults, and that includes ListType
                ' being set to system list. Types not named here are left unchanged.
                Case enuListType.enuIndustryGroupList
                    SetDefaultSystemListProperties()
                Case enuListType.enuSystemList
                    SetDefaultSystemListProperties()
                Case enuListType.enuStaticSymbolList
                    SetDefaultStaticListProperties()
                Case enuListType.enuCustomGroup
                    SetDefaultGroupListProperties()
            End Select
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------
    Public Function ContainsAnyField(ByVal colFields As Specialized.StringCollection) As Boolean
        'Checks if the where clause in the Sort Box contains any of the fields
        ' in the strings collection passed.
        ' Is used to check if the where boxes of all lists contain any fundamantal fields.
        Dim sReturn As String = String.Empty
        Dim sFieldName As String

        Try
            For Each sFieldName In colFields
                ' InStr does a case-insensitive substring search in SQLTextActive, so a field name
                ' that is also part of a longer name, such as "PE" inside "PEG", counts as a
                ' match.
                If InStr(SQLTextActive, sFieldName, vbTextCompare) > 0 Then
                    ContainsAnyField = True
                    Exit Function
                End If
            Next
            ContainsAnyField = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    Public Function ContainsTimeframe(ByVal nTimeframeFilter As enuTimeframeFilter, ByVal oTimeframe As VTUtility80.CPeriod) As Boolean
        Dim sReturn As String = String.Empty
        Try
            ' The All filter matches even a list with no rules.
            If nTimeframeFilter = (enuTimeframeFilter.enuAll) Then
                ContainsTimeframe = True
                Exit Function
            End If
            Dim oRule As CCriteriaRule, nIndex As Integer
            For nIndex = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules.Item(nIndex)
                Select Case nTimeframeFilter
                    Case enuTimeframeFilter.enuSpecific
                        ' A specific timeframe must compare equal through CPeriod.CompareTo, which
                        ' covers periodicity and compression together.
                        If oRule.Timeframe.CompareTo(CObj(oTimeframe)) = 0 Then
                            ContainsTimeframe = True
                            Exit Function
                        End If
                    Case enuTimeframeFilter.enuAllEndOfDay
                        ' End-of-day means any periodicity other than tick or minute.
                        If oRule.Timeframe.Periodicity <> VTBase80.enuPeriodicity.enuTickly AndAlso oRule.Timeframe.Periodicity <> VTBase80.enuPeriodicity.enuMinutely _
                        Then
                            ContainsTimeframe = True
                            Exit Function
                        End If
                    Case enuTimeframeFilter.enuAllIntraday
                        ' Intraday means tick or minute periodicity; the first qualifying rule
                        ' ends the search.
                        If oRule.Timeframe.Periodicity = VTBase80.enuPeriodicity.enuTickly OrElse oRule.Timeframe.Periodicity = VTBase80.enuPeriodicity.enuMinutely Then
                            ContainsTimeframe = True
                            Exit Function
                        End If
                End Select
            Next
            ContainsTimeframe = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try

    End Function
    '------------------------------------------------------------------------------------------------------------------------
    Public Function HasPrePostMarketCriterias() As Boolean
        Dim sReturn As String = String.Empty
        Try
            Dim oRule As CCriteriaRule, nIndex As Integer
            For nIndex = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules.Item(nIndex)
                ' True as soon as one rule uses the extended-hours or after-hours session.
                If oRule.TradingSession = VTBase80.enuTradingSession.enuExtendedHours OrElse oRule.TradingSession = VTBase80.enuTradingSession.enuAfterHours Then
                    HasPrePostMarketCriterias = True
                    Exit Function
                End If
            Next
            HasPrePostMarketCriterias = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    Public Function HasOnlyPrePostMarketCriterias() As Boolean
        Dim sReturn As String = String.Empty
        Try
            Dim oRule As CCriteriaRule, nIndex As Integer
            For nIndex = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules.Item(nIndex)
                ' Any rule in another session ends the check with False. A list with no rules
                ' returns True because the loop never runs.
                If oRule.TradingSession <> VTBase80.enuTradingSession.enuExtendedHours AndAlso oRule.TradingSession <> VTBase80.enuTradingSession.enuAfterHours Then
                    HasOnlyPrePostMarketCriterias = False
                    Exit Function
                End If
            Next
            HasOnlyPrePostMarketCriterias = True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    Public Function GetMinimumTimeframe() As VTUtility80.CPeriod
        Dim sReturn As String = String.Empty
        Try
            Dim nIndex As Integer, oMinTF As New VTUtility80.CPeriod

            ' enuPeriodInvalid marks that no rule has been seen yet; with no rules it is what the caller gets
            ' back. Ties keep the earlier rule.
            oMinTF.Periodicity = VTBase80.enuPeriodicity.enuPeriodInvalid
            For nIndex = 0 To CriteriaRules.Count - 1
                Dim oRule As CCriteriaRule
                oRule = CriteriaRules.Item(nIndex)
                If oMinTF.Periodicity = -100 OrElse oRule.Timeframe.CompareTo(oMinTF) < 0 Then
                    ' Periodicity and compression are copied into oMinTF rather than taking the
                    ' rule's CPeriod object, so the returned period is not shared with any rule.
                    oMinTF.Periodicity = oRule.Timeframe.Periodicity
                    oMinTF.Compression = oRule.Timeframe.Compression
                End If
            Next
            GetMinimumTimeframe = oMinTF
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function
    '===================================================================================================================================================================
    Private Sub SetDefaultCustomListProperties()

        ' Custom lists are analyzed, editable and deletable, and are not query-based, so Evaluate
        ' runs their rules against their start lists.
        IsAnalyzed = True
        IsAlwaysAnalyzed() = False
        IsEditable() = True
        IsDeletable() = True
        IsQueryBased() = False
        BasedOn() = "M"
        IsViewable() = True
        ListType() = enuListType.enuCustomList
        Count() = 0
        ' The description starts as the list name, which is why ListName must be set first.
        Description() = ListName
        Script() = ""
        UpdateInterval = 300
        UpdatePeriodically() = False
        ' A new list names itself as its parent.
        ParentListID() = ListID
        ' Selects the symbols flagged in this list's own result column, e.g. ListID "-3" gives
        ' "[LIST_U3] <> 0".
        SQLText() = String.Format("[{0}] <> 0", ListShortName)

    End Sub

    Private Sub SetDefaultSystemListProperties()

        IsAnalyzed() = True
        IsAlwaysAnalyzed() = False
        IsEditable() = False
        IsDeletable() = False
        ' System lists are query-based: Evaluate counts their SQLText matches and does not run
        ' rules, and they cannot be edited, deleted or viewed.
        IsQueryBased() = True
        IsViewable() = False
        BasedOn() = "F"
        ListType() = enuListType.enuSystemList
        Count() = 0
        Description() = ListName
        Script() = ""
        UpdateInterval = 300
        UpdatePeriodically() = False
        ParentListID() = ListID
        SQLText() = String.Format("[{0}] <> 0", ListShortName)

    End Sub
    ''' <summary>
    ''' Like the system defaults, but the list is viewable, based on "M" and not query-based, so
    ''' Evaluate runs its rules; ListType still becomes system list.
    ''' </summary>
    Private Sub SetDefaultDalrizaListProperties()
        IsAnalyzed() = True
        IsAlwaysAnalyzed() = False
        IsEditable() = False
        IsDeletable() = False
        IsQueryBased() = False
        IsViewable() = True
        BasedOn() = "M"
        ListType() = enuListType.enuSystemList
        Count() = 0
        Description() = ListName
        Script() = ""
        UpdateInterval = 300
        UpdatePeriodically() = False
        ParentListID() = ListID
        SQLText() = String.Format("[{0}] <> 0", ListShortName)
    End Sub

    Private Sub SetDefaultStaticListProperties()

        ' Static lists are not analyzed. Their symbols come from the custom-group files, which
        ' UpdateSymbols writes and GetSymbols reads.
        IsAnalyzed = False
        IsAlwaysAnalyzed = False
        IsEditable() = True
        IsDeletable = True
        IsQueryBased() = True
        IsViewable() = False
        BasedOn() = "U" ' setting to "U" ("Undefined") to correct creation of Static List using New List Wizard.
        ListType() = enuListType.enuStaticSymbolList
        Count() = 0
        Description() = ListName
        Script() = ""
        UpdateInterval = 300
        UpdatePeriodically() = False
        ParentListID() = ListID
        ' Matches symbols whose StaticLists text contains the ID between pipes, with * as the Like
        ' wildcard; ID "42" matches "|17|42|". The ID is passed through SQLFixup.
        SQLText = String.Format("[StaticLists] Like '*|{0}|*'", modDBUtils.SQLFixup(ListID))

    End Sub


    Private Sub SetDefaultGroupListProperties()

        IsAnalyzed = False
        IsAlwaysAnalyzed = False
        IsEditable() = True
        IsDeletable = True
        IsQueryBased() = False
        IsViewable() = False
        ' "G" is not one of the letters that IsAnalyzable accepts, so Evaluate skips custom
        ' groups.
        BasedOn() = "G"
        ListType() = enuListType.enuCustomGroup
        Count() = 0
        Description() = ListName
        Script() = ""
        UpdateInterval = 300
        UpdatePeriodically() = False
        ParentListID() = ListID
        SQLText = String.Format("[StaticLists] Like '*|{0}|*'", modDBUtils.SQLFixup(ListID))

    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Public Shared Function ResolveSymbol(ByVal tToResolve As TypeSymbol, ByVal tRefSymbol As TypeSymbol, ByRef tResolved As TypeSymbol, ByVal bTranslate As Boolean) As Boolean
        Dim sReturn As String = String.Empty
        Dim tToResolveOT As tSymbol
        Dim tRefSymbolOT As tSymbol
        Dim tResolvedOT As tSymbol
        Try
            ' tResolved starts as the reference symbol, so on failure the caller receives
            ' tRefSymbol and False.
            tResolved = tRefSymbol
            tToResolveOT = tToResolve.ToOTSymbol
            tRefSymbolOT = tRefSymbol.ToOTSymbol()
            ' The data-provider manager works on the tSymbol layout, so both inputs are converted
            ' with ToOTSymbol and the result is converted back with FromOTSymbol.
            If Not goDPMgr.ResolveSymbol(tToResolveOT, tRefSymbolOT, tResolvedOT) Then
                Return False
            End If
            tResolved.FromOTSymbol(tResolvedOT)
            ' With bTranslate, index and option results are replaced by their VendorSymbol form;
            ' other symbol types keep the resolved text.
            If bTranslate Then
                If tResolved.nType = enuSymbolType.enuIndex Or tResolved.nType = enuSymbolType.enuOption Then
                    tResolved.sSymbol = VendorSymbol(tResolved.sSymbol, tResolved.sSymbol, tResolved.sSymbol, tResolved.nType)
                End If
            End If
            Return True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    ' PURPOSE: resolve special symbols \ abbreviations for sector, group, subgroup, index (e.g. $index. )
    ' INPUT/RETURN SECOND TO LAST PARAM: tToResolve.sSymbol holds the word to be resolved. Other fields may hold supplementary info for the translation
    ' INPUT: tRefSymbol = symbol used to retrieve information based on the abbreviation in sSymbol
    ' RETURN: tResolved = the resolved symbol
    ' RETURN: Function value = success
    Private Function ResolveSpecialSymbol(ByVal tToResolve As TypeSymbol, ByVal tRefSymbol As TypeSymbol, ByRef tResolved As TypeSymbol) As Boolean

        Dim bOK As Boolean = True
        Dim tResolved2 As TypeSymbol = tRefSymbol
        ' Matching ignores case and surrounding spaces, so " $index " is treated as $INDEX.
        Dim sSymbol As String = tToResolve.sSymbol.ToUpper.Trim

        ' $INDEX depends on the reference symbol's exchange: NYSE gives $NYA and any NASDAQ
        ' exchange gives $COMPQ. An unlisted exchange fails and leaves tResolved untouched.
        If sSymbol = "$INDEX" Then
            tResolved2.nType = enuSymbolType.enuIndex
            Select Case tRefSymbol.sExchange
                Case "AMEX"
                    tResolved2.sSymbol = "$XAX"
                Case "NASDAQ", "NASDAQ-BB", "NASDAQ-OTC"
                    tResolved2.sSymbol = "$COMPQ"
                Case "NYSE"
                    tResolved2.sSymbol = "$NYA"
                Case Else
                    bOK = False
            End Select
        ElseIf sSymbol = "$SECTOR" Then
            ' Sector, group and subgroup anchors take the name stored on the reference symbol and
            ' mark the result as a sector-type symbol.
            tResolved2.sSymbol = tRefSymbol.sSector
            tResolved2.nType = enuSymbolType.enuSector
        ElseIf sSymbol = "$GROUP" Then
            tResolved2.sSymbol = tRefSymbol.sGroup
            tResolved2.nType = enuSymbolType.enuSector
        ElseIf sSymbol = "$SUBGROUP" Then
            tResolved2.sSymbol = tRefSymbol.sSubGroup
            tResolved2.nType = enuSymbolType.enuSector
        Else
            bOK = False
        End If

        ' tResolved is written only on success, so Evaluate can pass the same variable for input
        ' and output and still see the original text after a failure.
        If bOK Then
            tResolved = tResolved2
            Return True
        End If

        Return False
    End Function

    Private Function SetAttributeAtDatabase(ByVal sNewValue As String) As Boolean
        ' here we used to try to immediately save the change to the database, but since many settings are changed 
        ' at the same time with the editor, we may need to discard each setting as it is made prior to accepting the dialog
        ' so we no longer try to save it at the database at this point. Instead, we return true.
        Return True
    End Function

    Public Function IsQuoteBasedRule(ByVal oRule As CCriteriaRule) As Boolean
        Dim sReturn As String = String.Empty
        Try
            Dim afSortValues() As String, rule As String, nPos As Integer
            'Build array with all sort keys expressed as valid field values or operators
            ReDim afSortValues(4)
            ' Array.BinarySearch needs ascending order, so any new quote field must be inserted at
            ' its alphabetical position.
            afSortValues(0) = "CLOSE"
            afSortValues(1) = "HIGH"
            afSortValues(2) = "LOW"
            afSortValues(3) = "OPEN"
            afSortValues(4) = "VOLUME"
            ' Only fundamental range rules can be quote-based; every other rule type returns False
            ' without looking at the field.
            If oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth Or oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly _
                Or oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly Then
                ' Uppercasing makes "close" or "Close" match "CLOSE".
                rule = oRule.FieldShortName.ToUpper()
                'Binary search expects the array to be sorted
                'Binary search returns a negative 
                'result if the search text is not
                'found.
                nPos = Array.BinarySearch(afSortValues, rule)
                'the "rule" is one of the quote fields
                Return nPos >= 0
            Else
                'Not even a proper type
                Return False
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function

    Public Function BuildQuoteRuleFormula(ByVal oRule As CCriteriaRule) As String
        Dim sReturn As String = String.Empty
        Try
            Dim anDataPoints() As Double, fUpper As Double, fLower As Double
            ' Percentage rules map their bounds to field values through the field's data points,
            ' while absolute rules use their bounds directly.
            If oRule.IsUsingPercentage Then
                With goSymbolListManager
                    Call .GetFieldDataPoints(anDataPoints, oRule.FieldShortName)
                    fUpper = .GetDataPointValue(anDataPoints, oRule.UpperValue)
                    fLower = .GetDataPointValue(anDataPoints, oRule.LowerValue)
                End With
            Else
                fUpper = CType(oRule.UpperValue, Double)
                fLower = CType(oRule.LowerValue, Double)
            End If
            ' Builds a formula from the bounds, e.g. field CLOSE with lower 5 and upper 10 gives
            ' "CLOSE >= 5 And CLOSE <= 10", with each number formatted by NumericToUS.
            If oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth Then
                Return oRule.FieldShortName & " >= " & VTUtility80.modDBUtils.NumericToUS(fLower) & " And " & oRule.FieldShortName & " <= " & VTUtility80.modDBUtils.NumericToUS(fUpper)
            ElseIf oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly Then
                Return oRule.FieldShortName & " <= " & VTUtility80.modDBUtils.NumericToUS(fUpper)
            ElseIf oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly Then
                Return oRule.FieldShortName & " >= " & VTUtility80.modDBUtils.NumericToUS(fLower)
            Else
                ' Any other rule type throws, and the handler catches the exception, so callers
                ' receive no formula.
                Throw New ApplicationException("Can't build a technical formula for other criteria than fundamental range.")
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sReturn) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sReturn, False)

        End Try
    End Function
End Class
