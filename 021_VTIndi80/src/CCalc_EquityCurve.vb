' Exposes an equity curve as a calculation object: per record, a date, an equity value and a
' percent invested, held in three parallel arrays with array indexes 0, 1 and 2. Data comes in
' through Calculate, which reads the date, close and volume series of a data pack, or through the
' Set*Data members and the per-record setters. Readers get whole arrays as clones through
' ArraySingleData and ArrayDateData, or single records through SingleData and DateData, with
' mnNumRec as the shared record count. The one parameter, the simulation method number, is only
' stored, along with the method name and two flags. Integer, trend-line, point-and-figure, pivot,
' date-value and double-value members always raise an error. Most getters wrap their body in a
' filtered Try that logs through modOTError, while setters have no Try, so their errors reach the
' caller directly.
Option Compare Binary
Option Explicit On
Option Strict On

Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility.VB6

Imports VTBase80

''' <summary>
''' ComClass exposes the public members to COM under these fixed class and interface IDs, so COM
''' clients bound to them depend on both staying unchanged.
''' </summary>
<ComClass("882DD650-EABB-42EA-A681-74046F8C0CE2", "BADB01D6-95E0-4067-A6CD-28086DEE44EC")> _
Public NotInheritable Class CCalc_EquityCurve
   Inherits CCalculationsBase
   Implements IDisposable

   ''' <summary>
   ''' Calculate fills this array together with mafEquity and mafPercentInvested for the same record
   ''' numbers. SetArrayDateData and SetArraySingleData replace each array on its own, so the three
   ''' lengths can differ.
   ''' </summary>
   Private madDateRange() As Date ' Index by rec # of dates of equity array values
   ''' <summary>
   ''' Equity per record, array index 1. Calculate takes it from the data pack's close series.
   ''' </summary>
   Private mafEquity() As Single
   ''' <summary>
   ''' Percent invested per record, array index 2. Calculate takes it from the data pack's volume
   ''' series.
   ''' </summary>
   Private mafPercentInvested() As Single

   ''' <summary>
   ''' Simulation method number and the only parameter (index 0). It starts at 0, is set through
   ''' ParameterValue, appears in UniqueID and is carried over by Clone, but Calculate never reads
   ''' it.
   ''' </summary>
   Private mnMethod As Integer = 0
   ''' <summary>
   ''' Shared by MethodName and StringValue(0), so either setter overwrites the other's value. Clone
   ''' does not carry it over.
   ''' </summary>
   Private msMethodName As String ' Store the simulation method actually used

   ''' <summary>
   ''' These two flags are only stored and returned, as BooleanValue(0) and BooleanValue(1).
   ''' </summary>
   Private mbEnabled As Boolean
   Private mbConstraintsMet As Boolean

   ''' <summary>
   ''' ArrayNumRec reports this count for every array. It is written by Calculate, by
   ''' SetArrayDateData, and by SetArraySingleData for index 1 only, so whichever of these ran last
   ''' decides it.
   ''' </summary>
   Private mnNumRec As Integer ' Number of records in Parameter Arrays - Same for parameters
   Private mnTerm As enuTerm
   '---------------------------------------------------------
   Public Overrides ReadOnly Property Name() As String
      Get
         Const sPROC As String = "Name"
         Dim sTraceStack As String = String.Empty

         ' As in most getters here, the Catch runs only if modOTError.FilterNativeException
         ' accepts the exception. In that case the exception is logged and the getter ends without
         ' a Return, so the caller gets the type's default value, which is Nothing for strings and
         ' arrays. An exception the filter rejects propagates to the caller.
         Try : Return "EquityCurveData"

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try

      End Get
   End Property

   Public Overrides ReadOnly Property UniqueID() As String
      Get
         Const sPROC As String = "UniqueID"
         Dim sTraceStack As String = String.Empty

         ' Builds the key from the method number: mnMethod = 2 gives "EquityCurveData (2)". Two
         ' instances that differ only in method therefore get distinct IDs.
         Try : Return Name & " (" & mnMethod & ")"

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
   End Property

   '*********************************************************
   Public Overrides Property Term() As enuTerm
      Get
         Const sPROC As String = "Term:Get"
         Dim sTraceStack As String = String.Empty

         Try : Return mnTerm

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
      Set(ByVal nTerm As enuTerm)
         ' Stored only. Clone copies it to the new instance.
         mnTerm = nTerm
      End Set
   End Property
   '*********************************************************
   Public Property MethodName() As String
      Get
         Const sPROC As String = "MethodName:Get"
         Dim sTraceStack As String = String.Empty

         Try : Return msMethodName

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
      Set(ByVal Val As String)
         ' Writes the same field as StringValue(0).
         msMethodName = Val
      End Set
   End Property
   '*********************************************************
   'indicator based parameters
   Public Overrides ReadOnly Property NumParameters() As Short
      Get
         Const sPROC As String = "NumParameters:Get"
         Dim sTraceStack As String = String.Empty

         ' Clone loops over this count, so adding a parameter means raising it and extending
         ' ParameterName, ParameterValue and ParameterValueDefault to match.
         Try : Return 1 ' This one only needs 1

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
   End Property

   Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
      Get
         Const sPROC As String = "ParameterName:Get"
         Dim sTraceStack As String = String.Empty

         Try

            Select Case nIndex
               Case 0 : Return "Simulation Method"

               ' The thrown exception passes through the same filter. If the filter accepts it,
               ' the caller receives Nothing instead of an exception.
               Case Else : Throw New ArgumentException("Parameter " & nIndex & " does not exist!")
            End Select

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
   End Property

   Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
      Get
         Const sPROC As String = "ParameterValue:Get"
         Dim sTraceStack As String = String.Empty

         Try

            Select Case nIndex
               ' Returns the stored Integer as a Single. The value read back is therefore the
               ' rounded value that the setter kept.
               Case 0 : Return CSng(mnMethod)

               Case Else : Throw New ArgumentException("Parameter " & nIndex & " does not exist!")
            End Select

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get

      Set(ByVal fValue As Single)
         Select Case nIndex
            ' CInt rounds halves to even, so setting 2.5 stores 2 and 3.5 stores 4. A value
            ' outside the Integer range throws an OverflowException, which reaches the caller
            ' because this setter has no Try.
            Case 0 : mnMethod = CInt(fValue)

            Case Else : Throw New ArgumentException("Parameter " & nIndex & " does not exist!")
         End Select
      End Set
   End Property

   Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
      Get
         Const sPROC As String = "ParameterValueDefault:Get"
         Dim sTraceStack As String = String.Empty

         Try

            Select Case nIndex
               ' Matches the field's initial value of 0.
               Case 0 : Return 0

               Case Else : Throw New ArgumentException("Parameter " & nIndex & " does not exist!")
            End Select

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
   End Property
   '*********************************************************
   'calculation data
   Public Overrides ReadOnly Property NumArrays() As Short
      Get
         Const sPROC As String = "NumArrays:Get"
         Dim sTraceStack As String = String.Empty

         ' Index 0 holds dates and indexes 1 and 2 hold singles, as ArrayType reports.
         Try : Return 3  ' Dates, Equity and PctInv

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
   End Property

   Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
      Get
         Const sPROC As String = "ArrayName:Get"
         Dim sTraceStack As String = String.Empty

         Try

            Select Case nArrayIndex
               Case 0 : Return "Date Range"
               Case 1 : Return "Equity Curve"
               Case 2 : Return "Percent Invested"

               ' An unknown index raises an error. If the filter accepts it, the caller gets
               ' Nothing.
               Case Else : Err.Raise(-2147467263)
            End Select

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
   End Property

   Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
      Get
         Const sPROC As String = "ArrayNumRec:Get"
         Dim sTraceStack As String = String.Empty

         ' The index is not checked, so every index, valid or not, gets the same count. After the
         ' Set*Data members run, that count need not equal the length of a given array.
         Try : Return mnNumRec

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
   End Property

   Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
      Const sPROC As String = "ArrayType"
      Dim sTraceStack As String = String.Empty

      Try

         Select Case nArrayIndex
            Case 0 : Return enumCalculationArrayType.DateType
            Case 1 : Return enumCalculationArrayType.SingleType
            Case 2 : Return enumCalculationArrayType.SingleType

            ' This goes through the same filter. If the filter accepts it, the caller gets the
            ' enum's zero value.
            Case Else : Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
         End Select

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Function

   Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
      Const sPROC As String = "ArraySingleData:Get"
      Dim sTraceStack As String = String.Empty

      Try

         Select Case nArrayIndex
            ' Array.Clone gives a new array of the same values, so writes the caller makes to the
            ' result do not reach this instance. A Nothing array, before any data arrives or after
            ' Dispose, makes this call fail into the Catch.
            Case 1 : Return CType(mafEquity.Clone(), Single())
            Case 2 : Return CType(mafPercentInvested.Clone(), Single())

            ' Index 0, the dates, is served by ArrayDateData, not here.
            Case Else : Err.Raise(-2147467263)
         End Select

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Function

   Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
      Const sPROC As String = "SetArraySingleData"
      Dim sTraceStack As String = String.Empty

      Try
         Select Case nArrayIndex
            Case 1
               If afData Is Nothing Then
                  ' Nothing becomes an empty array, so the call does not fail and mnNumRec becomes
                  ' 0.
                  ReDim mafEquity(-1)
               Else
                  mafEquity = CType(CopyArray(afData), Single())
               End If
               ' Only the equity array sets the count. Replacing percent invested through index 2
               ' leaves mnNumRec unchanged.
               mnNumRec = mafEquity.Length
            Case 2
               If afData Is Nothing Then
                  ReDim mafPercentInvested(-1)
               Else
                  mafPercentInvested = CType(CopyArray(afData), Single())
               End If

            Case Else : Err.Raise(-2147467263)
         End Select

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Sub

   Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal nRec As Integer) As Single
      Get
         Const sPROC As String = "SingleData:Get"
         Dim sTraceStack As String = String.Empty

         Try

            Select Case nArrayIndex
               ' An nRec outside 0 to length-1 throws IndexOutOfRangeException into the Catch. The
               ' setter below has no Try, so the same error reaches the caller.
               Case 1 : Return mafEquity(nRec)
               Case 2 : Return mafPercentInvested(nRec)

               Case Else : Err.Raise(-2147467263)
            End Select

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try

      End Get

      Set(ByVal fValue As Single)
         Select Case nArrayIndex
            ' Writes in place, so the array must already be sized by Calculate or a Set*Data call.
            Case 1 : mafEquity(nRec) = fValue
            Case 2 : mafPercentInvested(nRec) = fValue

            Case Else : Err.Raise(-2147467263)
         End Select
      End Set
   End Property

   Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
      Const sPROC As String = "ArrayIntegerData"
      Dim sTraceStack As String = String.Empty

      Try

         ' No integer arrays exist here. Every call raises the same error code that other members
         ' use for unknown indexes, and if the filter accepts it the caller gets Nothing.
         Err.Raise(-2147467263)

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Function

   Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
      Const sPROC As String = "SetArrayIntegerData"
      Dim sTraceStack As String = String.Empty

      Try

         ' Always raises. The passed array is ignored.
         Err.Raise(-2147467263)

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Sub

   Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
      Get
         Const sPROC As String = "IntegerData:Get"
         Dim sTraceStack As String = String.Empty

         Try

            Err.Raise(-2147467263)

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
      Set(ByVal Value As Integer)

         ' This setter has no Try, so the error always reaches the caller.
         Err.Raise(-2147467263)
      End Set
   End Property

   Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As VTBase80.tTrendLine
      Const sPROC As String = "TrendLineData"
      Dim sTraceStack As String = String.Empty

      Try

         ' Trend lines are not held here. This raises the same error as the integer members.
         Err.Raise(-2147467263)

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Function

   Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As VTBase80.tTrendLine)
      Const sPROC As String = "SetTrendLineData"
      Dim sTraceStack As String = String.Empty

      Try

         ' Always raises. nData is never read.
         Err.Raise(-2147467263)

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Sub

   Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As VTBase80.tTrendLine
      Get
         Const sPROC As String = "TrendLineDataByRecord:Get"
         Dim sTraceStack As String = String.Empty

         Try

            Err.Raise(-2147467263)

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
   End Property

   Public Overrides Function Clone() As CCalculationsBase
      Const sPROC As String = "Clone:Get"
      Dim sTraceStack As String = String.Empty

      Try
         ' The new instance starts with empty arrays and default flags. Only the term and the
         ' parameters are carried across, not the curve data, the method name or the flags.
         Dim nclc As New CCalc_EquityCurve

         ' Import things from base class
         nclc.Term = mnTerm

         Dim i As Integer

         'setup parameters so that they are not set to zero
         For i = 0 To Me.NumParameters - 1
            ' With one parameter this copies only mnMethod. The value goes through CSng and back
            ' through CInt, so a whole number arrives unchanged.
            nclc.ParameterValue(i) = Me.ParameterValue(i)
         Next i

         ' The result is assigned through the function name. If any step throws and the filter
         ' accepts the exception, Clone returns Nothing.
         Clone = nclc

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Function

   ''' <summary>
   ''' Takes the curve from the equity data pack it is attached to: for each bar its date, its close
   ''' (the equity) and its volume (the percent invested), from nStartRec on, or from bar 0 while no
   ''' curve is held yet. With no bars, the arrays keep what they hold.
   ''' </summary>
   Public Overrides Sub Calculate(ByVal oDP As VTBase80.COTDPBase, ByVal nStartRec As Integer)
      Const sPROC As String = "Calculate"
      Dim sTraceStack As String = String.Empty

      Try
         Dim adDate() As Date
         Dim afClose() As Single
         Dim afVolume() As Single
         Dim nRec As Integer

         If oDP.NumRec <= 0 Then Exit Sub
         ' A negative start is also reset to 0. When a curve is already held, records below
         ' nStartRec keep their earlier values.
         If nStartRec < 0 OrElse mafEquity Is Nothing OrElse mafEquity.Length = 0 Then nStartRec = 0

         ' The record count is set before the data is copied.
         mnNumRec = oDP.NumRec
         ' The loop assumes each series holds at least NumRec elements. A shorter series throws
         ' IndexOutOfRangeException mid-loop, after the three arrays have already been resized.
         adDate = oDP.ArrDate()
         afClose = oDP.ArrClose()
         afVolume = oDP.ArrVolume()
         ' ReDim Preserve keeps the values below nStartRec and grows or cuts the array to the new
         ' count, creating it if it is Nothing. Example: with 100 records held, NumRec = 102 and
         ' nStartRec = 100, each array becomes 102 long and only records 100 and 101 are copied.
         ReDim Preserve madDateRange(mnNumRec - 1)
         ReDim Preserve mafEquity(mnNumRec - 1)
         ReDim Preserve mafPercentInvested(mnNumRec - 1)
         ' If nStartRec is at or beyond mnNumRec, the loop does not run and only the resizing
         ' takes effect.
         For nRec = nStartRec To mnNumRec - 1
            madDateRange(nRec) = adDate(nRec)
            mafEquity(nRec) = afClose(nRec)
            mafPercentInvested(nRec) = afVolume(nRec)
         Next nRec

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Sub
   '*********************************************************
   'pnf data
   Public Overrides Sub PointAndFigureData(ByRef atColumns() As VTBase80.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As VTBase80.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
      Const sPROC As String = "PointAndFigureData"
      Dim sTraceStack As String = String.Empty

      Try

         ' Point-and-figure data is not held here, so this always raises. The ByRef outputs are
         ' left as passed.
         Err.Raise(-2147467263)

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Sub

   Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
      Const sPROC As String = "WildersPivotData"
      Dim sTraceStack As String = String.Empty

      Try

         ' Always raises. If the filter accepts the error, the function returns False and no ByRef
         ' output is set.
         Err.Raise(-2147467263)

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Function

   '*********************************************************
   Public Overrides ReadOnly Property UpdateOrder() As Integer
      Get
         Const sPROC As String = "UpdateOrder:Get"
         Dim sTraceStack As String = String.Empty

         ' A constant. Nothing in this class changes it.
         Try : Return 8

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
   End Property

   Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal nRec As Integer) As Date
      Get
         Const sPROC As String = "DateData:Get"
         Dim sTraceStack As String = String.Empty

         Try

            Select Case nArrayIndex
               ' Only array index 0 holds dates. Bounds behave as in SingleData.
               Case 0 : Return madDateRange(nRec)
               Case Else : Err.Raise(-2147467263)

            End Select

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
      Set(ByVal dDate As Date)
         Select Case nArrayIndex
            ' This setter has no Try, so a bad index or record number reaches the caller.
            Case 0 : madDateRange(nRec) = dDate
            Case Else : Err.Raise(-2147467263)
         End Select
      End Set
   End Property

   Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)

      Const sPROC As String = "SetArrayDateData"
      Dim sTraceStack As String = String.Empty

      Try

         Select Case nArrayIndex
            Case 0
               If adData Is Nothing Then
                  ' Nothing becomes an empty array and sets mnNumRec to 0, even if the equity
                  ' arrays still hold values.
                  ReDim madDateRange(-1)
               Else
                  madDateRange = CType(CopyArray(adData), Date())
               End If
               ' The date array also sets the count. Calling this after SetArraySingleData(1)
               ' makes the date length decide ArrayNumRec.
               mnNumRec = madDateRange.Length
            Case Else : Err.Raise(-2147467263)
         End Select

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try

   End Sub

   Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
      Const sPROC As String = "ArrayDateData"
      Dim sTraceStack As String = String.Empty

      Try

         Select Case nArrayIndex
            ' Returns a clone, as ArraySingleData does. A Nothing array fails into the Catch.
            Case 0 : Return CType(madDateRange.Clone(), Date())

            Case Else : Err.Raise(-2147467263)
         End Select

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Function

   Public Overrides Property StringValue(ByVal nParam As Integer) As String
      Get
         Const sPROC As String = "StringValue:Get"
         Dim sTraceStack As String = String.Empty

         Try

            Select Case nParam
               ' Reads the same field as MethodName.
               Case 0 : Return msMethodName
               Case Else : Err.Raise(-2147467263)
            End Select

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
      Set(ByVal sValue As String)

         Select Case nParam
            Case 0 : msMethodName = sValue
            Case Else : Err.Raise(-2147467263)
         End Select
      End Set
   End Property

   Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
      Get
         Const sPROC As String = "BooleanValue:Get"
         Dim sTraceStack As String = String.Empty

         Try

            Select Case nParam
               ' Index 0 is the enabled flag and index 1 the constraints flag. Any other index
               ' raises.
               Case 0 : Return mbEnabled
               Case 1 : Return mbConstraintsMet

               Case Else : Err.Raise(-2147467263)
            End Select

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
      Set(ByVal bValue As Boolean)

         ' Any other index raises, and with no Try here the error reaches the caller.
         Select Case nParam
            Case 0 : mbEnabled = bValue
            Case 1 : mbConstraintsMet = bValue

            Case Else : Err.Raise(-2147467263)
         End Select
      End Set
   End Property

   Public Overrides Property DateValue(ByVal nParam As Integer) As Date
      Get
         Const sPROC As String = "DateValue:Get"
         Dim sTraceStack As String = String.Empty

         Try

            ' Date values are not held here. Both the getter and the setter raise.
            Err.Raise(-2147467263)

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
      Set(ByVal Value As Date)

         Err.Raise(-2147467263)
      End Set
   End Property

   Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
      Get
         Const sPROC As String = "DoubleValue:Get"
         Dim sTraceStack As String = String.Empty

         Try

            ' Double values are not held here. Both the getter and the setter raise.
            Err.Raise(-2147467263)

         Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
         End Try
      End Get
      Set(ByVal Value As Double)

         Err.Raise(-2147467263)
      End Set
   End Property
   '*********************************************************
   Public Sub Dispose() Implements IDisposable.Dispose
      Const sPROC As String = "Dispose"
      Dim sTraceStack As String = String.Empty

      Try
         ' Releases the three arrays but leaves mnNumRec at its old count, so ArrayNumRec still
         ' reports that count while the array accessors fail into their Catch blocks. A later
         ' Calculate refills the instance starting from record 0, since mafEquity is now Nothing.
         madDateRange = Nothing
         mafEquity = Nothing
         mafPercentInvested = Nothing

      Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sTraceStack)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTraceStack, False)
      End Try
   End Sub

End Class
