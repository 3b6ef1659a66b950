Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' The blocks of a strategy and how they are joined, as kept in the strategy file's ini table
''' "_VotingTree": section Blocks holds each block's UniqueID with its class (full type name),
''' section Inputs the UniqueIDs of the blocks that feed it (comma separated, in order), and
''' General/Root the block whose signals are the strategy's.
''' </summary>
Public Class CVotingTree

    Private Const SECTION_BLOCKS As String = "Blocks"
    Private Const SECTION_INPUTS As String = "Inputs"

    Private mcolBlocks As SortedList
    Private mcolInputs As SortedList
    Private msRoot As String = ""

    Public Sub New()
        mcolBlocks = New SortedList(StringComparer.OrdinalIgnoreCase)
        mcolInputs = New SortedList(StringComparer.OrdinalIgnoreCase)
    End Sub

    ''' <summary>
    ''' Reads the tree from the strategy file and creates its blocks (not yet loaded). A block
    ''' whose class can't be created is logged and left out.
    ''' </summary>
    Public Sub Load(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String, ByVal oDB As dao.Database)
        Dim sNativeStack As String = String.Empty
        Try
            Dim oIni As New CIni(sPath, sTable, sPassword, oDB)
            Dim colItems As SortedList = Nothing
            Dim oBlock As CStrategyBlockBase
            Dim sUniqueID As String
            Dim sInputs As String

            mcolBlocks.Clear()
            mcolInputs.Clear()
            msRoot = oIni.LoadData("General", "Root", "")
            If oIni.GetItemListInSection(SECTION_BLOCKS, colItems) Then
                For i As Integer = 0 To colItems.Count - 1
                    sUniqueID = CStr(colItems.GetKey(i))
                    oBlock = CVotingEngineLib.CreateStrategyBlock(oIni.LoadData(SECTION_BLOCKS, sUniqueID, ""))
                    If oBlock Is Nothing Then
                        Log("CVotingTree: the block " & sUniqueID & " of " & sPath & " can't be created.")
                    Else
                        oBlock.UniqueID = sUniqueID
                        mcolBlocks.Add(sUniqueID, oBlock)
                        sInputs = oIni.LoadData(SECTION_INPUTS, sUniqueID, "")
                        mcolInputs.Add(sUniqueID, SplitInputs(sInputs))
                    End If
                Next i
            End If
            oIni.Dispose()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>Writes the tree back to the strategy file, replacing what was there.</summary>
    Public Sub Save(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String)
        Dim sNativeStack As String = String.Empty
        Try
            Dim oIni As New CIni(sPath, sTable, sPassword)

            oIni.DeleteSection(SECTION_BLOCKS)
            oIni.DeleteSection(SECTION_INPUTS)
            For i As Integer = 0 To mcolBlocks.Count - 1
                oIni.SaveData(SECTION_BLOCKS, CStr(mcolBlocks.GetKey(i)), mcolBlocks.GetByIndex(i).GetType.FullName)
                oIni.SaveData(SECTION_INPUTS, CStr(mcolBlocks.GetKey(i)), String.Join(",", Inputs(CStr(mcolBlocks.GetKey(i)))))
            Next i
            oIni.SaveData("General", "Root", msRoot)
            oIni.Dispose()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>Adds a block fed by the blocks asInputs (already in the tree).</summary>
    Public Sub AddBlock(ByVal oBlock As CStrategyBlockBase, ByVal asInputs() As String)
        mcolBlocks(oBlock.UniqueID) = oBlock
        If asInputs Is Nothing Then asInputs = New String() {}
        mcolInputs(oBlock.UniqueID) = asInputs
    End Sub

    ''' <summary>The blocks of the strategy, by UniqueID.</summary>
    Public Function GetStrategies() As SortedList
        Return mcolBlocks
    End Function

    Public ReadOnly Property Inputs(ByVal sUniqueID As String) As String()
        Get
            If mcolInputs.ContainsKey(sUniqueID) Then Return CType(mcolInputs(sUniqueID), String())
            Return New String() {}
        End Get
    End Property

    ''' <summary>
    ''' The block whose signals are the strategy's: the one named Root, else the one no other block
    ''' takes as input (the last of them by UniqueID).
    ''' </summary>
    Public Property Root() As String
        Get
            If msRoot.Length > 0 AndAlso mcolBlocks.ContainsKey(msRoot) Then Return msRoot
            Dim sRoot As String = ""
            For Each sUniqueID As String In mcolBlocks.Keys
                Dim bFeeds As Boolean = False
                For Each asInputs As String() In mcolInputs.Values
                    If Array.IndexOf(asInputs, sUniqueID) >= 0 Then bFeeds = True
                Next
                If Not bFeeds Then sRoot = sUniqueID
            Next
            Return sRoot
        End Get
        Set(ByVal sValue As String)
            msRoot = sValue
        End Set
    End Property

    Private Shared Function SplitInputs(ByVal sInputs As String) As String()
        If Len(Trim(sInputs)) = 0 Then Return New String() {}
        Dim asInputs() As String = sInputs.Split(","c)
        For i As Integer = 0 To asInputs.Length - 1
            asInputs(i) = Trim(asInputs(i))
        Next i
        Return asInputs
    End Function

End Class
