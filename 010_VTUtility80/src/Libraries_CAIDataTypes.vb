' Defines a typed list of CAIResult values, a probe record that owns one such list alongside rule
' and performance figures, and a DataTable wrapper that serializes itself with BinaryFormatter.
' Every property getter and public collection method wraps its work in a Try whose Catch runs only
' when modOTError.FilterNativeException returns True for the exception. When it does, the error is
' logged with sNativeInfo appended to the stack trace, and the member falls through to its type's
' default (Nothing, 0 or False). Exceptions the filter rejects propagate to the caller.
' CBinaryDataTable round-trips by pairing Serialize with GetObjectData, and the shared Deserialize
' with the protected constructor.
Option Strict Off
Option Explicit On
Imports VTBase80
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
''' <summary>
''' Collection of CAIResult instances
''' </summary>
Public Class CAIResults
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Every access goes through CollectionBase.List, so an index outside 0 to Count-1 raises
    ''' ArgumentOutOfRangeException, and a set also runs the OnValidate and OnSet type checks.
    ''' </summary>
    Default Public Property Item(ByVal nIndex As Integer) As CAIResult
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' If the filter catches a failure here, the getter returns Nothing rather than
                ' throwing.
                Item = CType(List(nIndex), CAIResult)
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As CAIResult)

            ' The setter has no Try, so a bad index or a rejected type always reaches the caller.
            List(nIndex) = Value

        End Set
    End Property

#Region "Public Interface - Add / IndexOf / Insert / Remove / Contains"

    ''' <summary>
    ''' List.Add runs OnValidate and then OnInsert before storing, and returns the new zero-based
    ''' index: with two items already held it returns 2. If the filter catches a failure, the
    ''' function returns 0.
    ''' </summary>
    Public Function Add(ByVal oValue As CAIResult) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Return (List.Add(oValue))
        Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds a CAIResult whose condition takes the constructor's default of False, then routes it
    ''' through Add(CAIResult) so that the same type checks and index result apply.
    ''' </summary>
    Public Function Add(ByVal bSystem As Boolean, ByVal fValue As Single) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Return Add(New CAIResult(bSystem, fValue))
        Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Same as the two-argument overload, but the condition flag is passed through explicitly.
    ''' </summary>
    Public Function Add(ByVal bSystem As Boolean, ByVal fValue As Single, ByVal bCondition As Boolean) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Return Add(New CAIResult(bSystem, fValue, bCondition))
        Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Returns -1 when the value is absent. CAIResult does not override Equals, so matching is by
    ''' reference: a new CAIResult holding the same values as a stored one is not found.
    ''' </summary>
    Public Function IndexOf(ByVal oValue As CAIResult) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Return List.IndexOf(oValue)
        Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' nIndex may range from 0 to Count, where Count appends at the end. Anything outside that
    ''' range raises ArgumentOutOfRangeException before OnInsert runs.
    ''' </summary>
    Public Sub Insert(ByVal nIndex As Integer, ByVal oValue As CAIResult)
        Dim sNativeInfo As String = String.Empty
        Try
            List.Insert(nIndex, oValue)
        Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    ''' <summary>
    ''' Removes the first entry that is the same instance as oValue, since equality is by reference.
    ''' </summary>
    Public Sub Remove(ByVal oValue As CAIResult)
        Dim sNativeInfo As String = String.Empty
        Try
            List.Remove(oValue)
        Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Like IndexOf, this is a reference comparison, not a comparison of the stored values.
    ''' </summary>
    Public Function Contains(ByVal oValue As CAIResult) As Boolean
        ' If value is not of type CAIResult, this will return false.
        Dim sNativeInfo As String = String.Empty
        Try
            Return (List.Contains(oValue))
        Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region

#Region "Validation - OnInsert / OnRemove / OnSet / OnValidate"

    ''' <summary>
    ''' The comparison is exact, so an instance of a class derived from CAIResult is rejected as
    ''' well. A Nothing value makes GetType throw NullReferenceException instead of
    ''' ArgumentException.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal nIndex As Integer, ByVal oValue As Object)
        If oValue.GetType IsNot GetType(CAIResult) Then
            Throw New ArgumentException("oValue must be of type CAIResult.", "oValue")
        End If
    End Sub


    ''' <summary>
    ''' Applies the same exact-type rule when an item is removed.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal nIndex As Integer, ByVal oValue As Object)
        If oValue.GetType IsNot GetType(CAIResult) Then
            Throw New ArgumentException("oValue must be of type CAIResult.", "oValue")
        End If
    End Sub


    ''' <summary>
    ''' Only the incoming value is checked; the value being replaced is not inspected.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal nIndex As Integer, ByVal oOldValue As Object, ByVal oNewValue As Object)
        If oNewValue.GetType IsNot GetType(CAIResult) Then
            Throw New ArgumentException("oNewValue must be of type CAIResult.", "oNewValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls OnValidate before each add, insert, remove and set, so the On*
    ''' overrides above repeat this check. Unlike them, this exception names no parameter.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal oValue As Object)
        If oValue.GetType IsNot GetType(CAIResult) Then
            Throw New ArgumentException("oValue must be of type CAIResult.")
        End If
    End Sub

#End Region

End Class


Public Class CAIProbe
    ''' <summary>
    ''' Created together with the probe and exposed only through the read-only AIResults property.
    ''' Callers can fill or clear the list in place but cannot replace it or set it to Nothing.
    ''' </summary>
    Private moAIResults As New CAIResults
    ' AI rule number
    Private mnRule As Integer
    ' AI Rule Record
    Private mnRec As Integer

    ''' <summary>
    ''' Stays Nothing until RuleReqBin is assigned.
    ''' </summary>
    Private manRuleReqBin() As Integer
    Private mfHitRate As Single
    Private mfFitness As Single
    Private mfStdDev As Single
    Private mbLongSig As Boolean
    Private mfAPR As Single
    Private mnHits As Integer
    Private mfProfitPerTrade As Single


    ''' <summary>
    ''' Returns the live list, so changes a caller makes through it are visible to every other
    ''' holder of this probe.
    ''' </summary>
    Public ReadOnly Property AIResults() As CAIResults
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AIResults = moAIResults
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    Public Property Rule() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Rule = mnRule
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nValue As Integer)
            mnRule = nValue
        End Set
    End Property
    Public Property Rec() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Rec = mnRec
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nValue As Integer)
            mnRec = nValue
        End Set
    End Property
    ''' <summary>
    ''' Both accessors pass the array reference unchanged, so the probe and the caller share one
    ''' array. A later element change made through either reference is seen by both.
    ''' </summary>
    Public Property RuleReqBin() As Integer()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                RuleReqBin = manRuleReqBin
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nValues() As Integer)
            manRuleReqBin = nValues
        End Set
    End Property
    Public Property HitRate() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HitRate = mfHitRate
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            mfHitRate = fValue
        End Set
    End Property
    Public Property Fitness() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Fitness = mfFitness
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            mfFitness = fValue
        End Set
    End Property
    Public Property StdDev() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                StdDev = mfStdDev
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            mfStdDev = fValue
        End Set
    End Property
    Public Property APR() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                APR = mfAPR
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            mfAPR = fValue
        End Set
    End Property

    ''' <summary>
    ''' Total Hits for the probe on a data
    ''' </summary>
    ''' <value>Total Hits</value>
    Public Property Hits() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Hits = mnHits
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nValue As Integer)
            mnHits = nValue
        End Set
    End Property

    Public Property ProfitPerTrade() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ProfitPerTrade = mfProfitPerTrade
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            mfProfitPerTrade = fValue
        End Set
    End Property

    Public Property LongSig() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LongSig = mbLongSig
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mbLongSig = bValue
        End Set
    End Property

End Class

''' <summary>
''' Bins, Bin and BoolOperator are not set by the constructor, so they start as Nothing, 0 and False
''' until assigned.
''' </summary>
Public Class CAIResult
    Private mbSystem As Boolean
    Private mfValue As Single
    Private mbCondition As Boolean
    Private mafBins() As Single
    Private mnBin As Integer
    Private mbBoolOperator As Boolean

    ''' <summary>
    ''' bCondition is optional and defaults to False; the two-argument CAIResults.Add overload
    ''' depends on this default.
    ''' </summary>
    Public Sub New(ByVal bSystem As Boolean, ByVal fValue As Single, Optional ByVal bCondition As Boolean = False)
        mbSystem = bSystem
        mfValue = fValue
        mbCondition = bCondition
    End Sub

    Public Property SystemBased() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SystemBased = mbSystem
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mbSystem = bValue
        End Set
    End Property
    Public Property Value() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Value = mfValue
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            mfValue = fValue
        End Set
    End Property
    Public Property ConditionResult() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConditionResult = mbCondition
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mbCondition = bValue
        End Set
    End Property
    ''' <summary>
    ''' Like CAIProbe.RuleReqBin, this stores and returns the caller's array itself, so element
    ''' changes are shared between both references.
    ''' </summary>
    Public Property Bins() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Bins = mafBins
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal afValue() As Single)
            mafBins = afValue
        End Set
    End Property
    Public Property Bin() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Bin = mnBin
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nValue As Integer)
            mnBin = nValue
        End Set
    End Property
    Public Property BoolOperator() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                BoolOperator = mbBoolOperator
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mbBoolOperator = bValue
        End Set
    End Property
End Class

''' <summary>
''' Being Serializable and implementing ISerializable makes BinaryFormatter call GetObjectData to
''' decide what is written. It then needs the protected (SerializationInfo, StreamingContext)
''' constructor to rebuild the object when reading.
''' </summary>
<Serializable()> Public Class CBinaryDataTable
    Implements ISerializable
    ''' <summary>
    ''' The public constructor keeps the caller's table rather than a copy, and the DataTable
    ''' property hands that same instance back.
    ''' </summary>
    Private moDataTable As System.Data.DataTable

    Public Sub New(ByVal oDataTable As DataTable)
        ' The table is only read when Serialize triggers GetObjectData, so a Nothing table fails
        ' at that point with NullReferenceException, not here.
        moDataTable = oDataTable
    End Sub

    ''' <summary>
    ''' Rebuilds the table from what GetObjectData stored: column names, column type names and
    ''' each row's values.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        ' GetValue throws SerializationException if a key is missing, so these three names must
        ' match the ones written in GetObjectData exactly.
        Dim aColNames As ArrayList = CType(oData.GetValue("ColNames", GetType(ArrayList)), ArrayList)
        Dim aColTypes As ArrayList = CType(oData.GetValue("ColTypes", GetType(ArrayList)), ArrayList)
        Dim aDataRows As ArrayList = CType(oData.GetValue("DataRows", GetType(ArrayList)), ArrayList)
        Dim nColumn As Integer

        moDataTable = New DataTable
        ' Columns are rebuilt in stored order, relying on aColNames and aColTypes being
        ' index-aligned. For example, ColNames {"Id","Price"} with ColTypes
        ' {"System.Int32","System.Single"} yields an Int32 column Id followed by a Single column
        ' Price.
        For nColumn = 0 To aColNames.Count - 1
            ' Passing True makes Type.GetType throw when the name cannot be resolved. A name
            ' without an assembly part is looked up only in the calling assembly and mscorlib.
            moDataTable.Columns.Add(CStr(aColNames(nColumn)), Type.GetType(CStr(aColTypes(nColumn)), True))
        Next nColumn
        ' Each element is one row's values in column order, and Rows.Add places them positionally.
        ' With the columns above, {1, 2.5F} becomes Id = 1 and Price = 2.5. Each rebuilt row is in
        ' the Added state.
        For Each aoValues As Object() In aDataRows
            moDataTable.Rows.Add(aoValues)
        Next
    End Sub

    ''' <summary>
    ''' Writes the table to oStream in the form Deserialize reads.
    ''' </summary>
    Public Sub Serialize(ByRef oStream As Stream)
        ' Because the class implements ISerializable, the formatter asks GetObjectData for the
        ' content. The stream is written from its current position and is neither rewound nor
        ' closed.
        Dim oBF As New BinaryFormatter()
        oBF.Serialize(oStream, Me)
    End Sub

    ''' <summary>
    ''' Returns the wrapped table itself, whether it was passed to the public constructor or rebuilt
    ''' during deserialization.
    ''' </summary>
    Public ReadOnly Property DataTable() As DataTable
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                DataTable = moDataTable
            Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' The Demand requires every caller on the stack to hold SerializationFormatter permission
    ''' under code access security before GetObjectData runs.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oColumn As DataColumn
        Dim aColNames As New ArrayList
        Dim aColTypes As New ArrayList
        Dim aDataRows As New ArrayList
        Dim oRow As DataRow
        ' Column order here sets both the list order and the position of each value in the row
        ' arrays, and the constructor depends on the two matching.
        For Each oColumn In moDataTable.Columns
            aColNames.Add(oColumn.ColumnName)
            ' Only the full type name is stored, without its assembly, which is why the
            ' constructor resolves types by name alone.
            aColTypes.Add(oColumn.DataType.FullName)
        Next
        ' ItemArray reads current values, so the table should hold no rows in the Deleted state
        ' when it is serialized.
        For Each oRow In moDataTable.Rows
            ' ItemArray returns a new object array per row, so the stored values are detached from
            ' the live DataRow.
            aDataRows.Add(oRow.ItemArray)
        Next
        ' Only these three entries are written. The table name, keys, constraints, expressions and
        ' row states are not carried across a round trip.
        oData.AddValue("ColNames", aColNames)
        oData.AddValue("ColTypes", aColTypes)
        oData.AddValue("DataRows", aDataRows)

    End Sub


    ''' <summary>
    ''' Reads one object graph from the stream's current position. The binder is set before
    ''' Deserialize so that type resolution for this stream goes through CDeserializationBinder. If
    ''' the filter catches a failure, the function returns Nothing.
    ''' </summary>
    Public Shared Function Deserialize(ByRef oStream As Stream) As CBinaryDataTable
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oBF As New BinaryFormatter()
            oBF.Binder = New CDeserializationBinder
            ' CType raises InvalidCastException when the stream's root object is not a
            ' CBinaryDataTable, and that exception also passes through the filtered Catch.
            Return (CType(oBF.Deserialize(oStream), CBinaryDataTable))
        Catch oEx As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
End Class
