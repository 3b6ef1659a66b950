Option Strict Off
Option Explicit On

Imports VTBase80.modGlobal
Imports VTDataStoreAPI80.modDataTypes
Imports VTUtility80.modUtility
Imports System.Data.SqlClient
Imports dao
Imports VTBase80.modOTFramework

''' <summary>
''' Maps condition strings to integer indexes stored in the ConditionInfo table of goDBResults.
''' Lookups from index to string are cached per instance.
''' </summary>
Friend Class CConditionManager
	
    Private Const CONDITION_INFO_TABLE As String = "ConditionInfo"
    Private Const INDEX_SEEK_INFO As String = "_SEEK_CONDITIONS"
    Private Const INDEX_SEEK_INDEX As String = "_SEEK_INDEX"

    Private Const QUERYDEF_INSERT As String = "_INSERT_CONDITION"
    Private Const QUERYDEF_DELETE As String = "_DELETE_CONDITION"
	
	'Current condition
	Private msCondition As String
	
	'Current condition's index
	Private mnConditionIndex As Integer
	
	'Collection of conditions that we've been passed
	Private mcolConditions As System.Collections.SortedList
	
	Friend Sub New()
		
		' Keys are boxed Integer indexes. A SortedList compares its keys, so a key of any other
		' type would fail against the existing keys.
		mcolConditions = New System.Collections.SortedList
	End Sub
	
    ''' <summary>
    ''' An empty string or Nothing sets the index to -1 without touching the database. A non-empty
    ''' condition that is not yet stored is inserted as a side effect.
    ''' </summary>
    Friend Sub SetCondition(ByVal sCondition As String)

        'DESCRIPTION:   Set the current condition, and find the index; if the
        '               condition is empty or nothing, set the index to nil
        '
        '   PARAMETERS: sCondition - the new condition string
        '      RETURNS: [none]
        '------------------------------------------------------------------------------------

        'If it's a valid condition, then set it's index
        If sCondition IsNot Nothing AndAlso sCondition.Length > 0 Then

            msCondition = sCondition
            ' This is 0 when goDBResults is Nothing.
            mnConditionIndex = GetConditionIndex()

        Else

            msCondition = ""
            mnConditionIndex = -1

        End If

    End Sub

    ''' <summary>
    ''' Results are cached after the first database read. A miss is cached too, as an empty string,
    ''' so the same index is not looked up again. Nothing is cached when goDBResults is Nothing.
    ''' </summary>
    Friend Function GetCondition(ByVal nConditionIndex As Integer) As String

        'DESCRIPTION:   Get the condition associated with nConditionIndex
        '
        '   PARAMETERS: nConditionIndex - the index for which to get the condition string
        '      RETURNS: the associated condition
        '------------------------------------------------------------------------------------

        Dim oRS As Recordset
        Dim sCondition As String

        'If it's not already in the collection, get it from the database
        If Not mcolConditions.Contains(CType(nConditionIndex, Object)) Then

            If goDBResults Is Nothing Then Return String.Empty

            oRS = goDBResults.OpenRecordset(CONDITION_INFO_TABLE, RecordsetTypeEnum.dbOpenTable, , )
            ' Index name example: "ConditionInfo" + "_SEEK_INDEX" gives
            ' "ConditionInfo_SEEK_INDEX". DAO only allows Seek on a table-type recordset after its
            ' Index has been set.
            oRS.Index = CONDITION_INFO_TABLE + INDEX_SEEK_INDEX
            oRS.Seek("=", nConditionIndex)

            If Not oRS.NoMatch Then

                sCondition = CType(oRS.Fields("Condition").Value, String)

            Else

                sCondition = ""

            End If

            oRS.Close()

            ' The key was confirmed absent above, so Add cannot hit a duplicate key.
            mcolConditions.Add(nConditionIndex, sCondition)

        End If

        'Return the result
        Return CType(mcolConditions(CType(nConditionIndex, Object)), String)

    End Function

    ''' <summary>
    ''' Inserts msCondition by running the stored query "ConditionInfo_INSERT_CONDITION". The result
    ''' is always True. Any failure comes back as an exception instead.
    ''' </summary>
    Friend Function InsertConditionInfo() As Boolean

        'DESCRIPTION:   Insert a new condition into the database
        '
        '   PARAMETERS: [none]
        '      RETURNS: success or failure
        '------------------------------------------------------------------------------------

        Dim oQueryDef As QueryDef = goDBResults.QueryDefs(CONDITION_INFO_TABLE & QUERYDEF_INSERT)

        ' The parameter name must match the one declared in the stored query.
        oQueryDef.Parameters("parCondition").Value = msCondition

        oQueryDef.Execute()

        Return True

    End Function

    ''' <summary>
    ''' Returns False only when there is no database. Rows are deleted by condition string, not by
    ''' index. Any entries already cached by GetCondition stay in mcolConditions.
    ''' </summary>
    Friend Function DeleteConditionInfo() As Boolean

        'DESCRIPTION:   Delete an existing condition from the database
        '
        '   PARAMETERS: [none]
        '      RETURNS: success or failure
        '------------------------------------------------------------------------------------

        Dim oQueryDef As QueryDef

        If goDBResults Is Nothing Then Return False

        ' The stored query name is "ConditionInfo_DELETE_CONDITION".
        oQueryDef = goDBResults.QueryDefs(CONDITION_INFO_TABLE & QUERYDEF_DELETE)

        oQueryDef.Parameters("parCondition").Value = msCondition

        oQueryDef.Execute()

        Return True

    End Function

    Friend ReadOnly Property ConditionIndex() As Integer
        Get

            ConditionIndex = mnConditionIndex

        End Get
    End Property

    Friend ReadOnly Property TableName() As String
        Get

            TableName = CONDITION_INFO_TABLE

        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when there is no database. It also returns 0, the function's default value, when
    ''' the row still cannot be found after inserting it.
    ''' </summary>
    Private Function GetConditionIndex() As Integer

        'DESCRIPTION:   Get the index associated with the current condition, insert it if
        '               it doesn't yet exist in the datastore
        '
        '   PARAMETERS: [none]
        '      RETURNS: the index associated with the current condition
        '------------------------------------------------------------------------------------

        Dim oRS As Recordset

        If goDBResults Is Nothing Then Return 0

        oRS = goDBResults.OpenRecordset(CONDITION_INFO_TABLE, RecordsetTypeEnum.dbOpenTable, , )
        Try
        ' The index used to find a condition by its text is "ConditionInfo_SEEK_CONDITIONS".
        oRS.Index = CONDITION_INFO_TABLE + INDEX_SEEK_INFO
        oRS.Seek("=", msCondition)

        If Not oRS.NoMatch Then

            GetConditionIndex = CType(oRS.Fields("ConditionIndex").Value, Integer)

        Else

            InsertConditionInfo()
            ' The same recordset is searched again so the ConditionIndex of the newly inserted row
            ' can be read.
            oRS.Seek("=", msCondition)

            If Not oRS.NoMatch Then

                GetConditionIndex = CType(oRS.Fields("ConditionIndex").Value, Integer)

            End If

        End If

        Finally
        oRS.Close()
        End Try

    End Function
End Class
