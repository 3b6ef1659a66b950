Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80.modUtilityMain

Partial Public Class CDP
  Inherits COTDPBase

  Private mnReserved As Integer

  ''' <summary>
  ''' Returns the cached trade period, which is Nothing until SetSymbol has run.
  ''' </summary>
  Public Overloads Overrides ReadOnly Property TradePeriodPC() As INSTradePeriodPC
    Get
      Const ksPROCEDURE As String = "TradeDayPC"

      Dim sTrace As String = String.Empty
      Try
#If DEBUGON Then
        sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
        Call PROCEDURE_ENTRY(sTrace)
#End If
        Return moTradePeriodPC
      Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
        Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
      Finally
#If DEBUGON Then
        Call PROCEDURE_EXIT(sTrace)
#End If
      End Try
    End Get
  End Property


  Public Overrides Sub UpdateCalculations(ByVal lStartRec As Integer)
    Const ksPROCEDURE As String = "UpdateCalculations"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.UNKNOWN_TAG & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If

      Dim oCalc As CCalculationsBase
      Dim lCalc As Integer
      Dim sKey As String
      Dim SL As SortedList

      ' The writer lock is held across every calculation, so readers never see a half-updated set
      ' of results.
      moDataLock.AcquireWriterLock(TIMEOUT)
      Try
        ' Calculations run in ascending key order, so UpdateOrder decides which runs first and
        ' UniqueID keeps equal orders apart; a repeated key makes Add throw.
        SL = New SortedList
        For lCalc = 0 To mcolCalculations.Count - 1
          oCalc = CType(mcolCalculations.GetByIndex(lCalc), CCalculationsBase)
          sKey = oCalc.UpdateOrder & "_" & oCalc.UniqueID
          SL.Add(sKey, oCalc)
        Next
        For Each oCalc In SL.Values
          oCalc.Calculate(Me, lStartRec)
        Next

        ' Guards Close(NumRec - 1), which would index -1 on an empty series.
        If NumRec > 0 Then
          ' only sort is we have data.
          goGlobals.goOptionsDataManager.Sort(Symbol, Close(NumRec - 1), Nothing, True)
        End If
      Finally
        Call moDataLock.ReleaseWriterLock()
      End Try
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Sub

  Public Overrides Function GetSymbolObject() As INSSymbol
    Const ksPROCEDURE As String = "GetSymbolObject"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If

      Return moDPMgr.GetSymbolObject(Me)
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Function

  Public Overrides Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Const ksPROCEDURE As String = "SetSymbol(String,String,String,Integer)"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If
      ' A new trade period is fetched only when none is cached, when the country or exchange
      ' differs (ignoring case), or when the symbol differs for a non-time-based periodicity. For
      ' time-based periods a symbol change alone keeps the cached one.
      If moTradePeriodPC Is Nothing OrElse (String.Compare(sCountry, msCountry, True) <> 0 OrElse String.Compare(sExchange, msExchange, True) <> 0 _
        OrElse (VTUtility80.CPeriod.IsNonTimeBased(moPeriod.Periodicity) AndAlso String.Compare(sSymbol, msSymbol, True) <> 0)) Then
        moTradePeriodPC = moDPMgr.GetTradePeriod(sSymbol, sCountry, sExchange, moPeriod.Periodicity, moPeriod.Compression)
      End If
      msSymbol = sSymbol
      msCountry = sCountry
      msExchange = sExchange
      mnSymbolType = nSymbolType
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Sub

  Public Overrides Function GetDPMgr() As IOTDPMgr
    Const ksPROCEDURE As String = "GetDPMgr"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If
      Return moDPMgr
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Function

  ''' <summary>
  ''' Returns the zigzag pivot at the record for dMarketDate, or -1 when there is no data or no
  ''' matching record. The date is tested against the last record first, which avoids a search in
  ''' the common case. If an error is logged, the function returns 0.
  ''' </summary>
  Public Overrides Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
    Const ksPROCEDURE As String = "GetPivotPointForDate"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If
      Dim nRec As Integer
      Dim oCalc As VTBase80.CCalculationsBase
      Dim nPivot As Integer
      Dim afOptions As Single() = New Single() {0}
      Dim lOrigNumRec As Integer

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try
        If mlNumRec = 0 Then
          Return -1
        End If

        'Check the last record
        If madDate(mlNumRec - 1).CompareTo(dMarketDate) = 0 Then
          nRec = mlNumRec - 1
        Else
          'find the record
          nRec = FindRecordByDate(dMarketDate)
        End If

        If nRec < 0 Then
          Return -1
        Else
          ' The stored zigzag calculation already covers the full series, so the last record needs
          ' no recalculation.
          If nRec = mlNumRec - 1 Then
            'don't need to recalc, just get the calc object
            oCalc = GetDPCalculation(enuDPCalculationType.CALC_ZIGZAGS, enuTerm.TERM_REGULAR, afOptions)
          Else
            oCalc = New VTIndi80.CCalc_DPZigZags
            lOrigNumRec = mlNumRec
            ' The record count is cut to nRec + 1 so that a fresh zigzag sees only data up to the
            ' requested date. For example, 500 records with nRec 120 give a 121-record run. The
            ' Finally restores the count even when Calculate throws, and the held writer lock
            ' keeps other threads from seeing the shortened count.
            mlNumRec = nRec + 1
            Try
              oCalc.Calculate(Me, 0)
            Finally
              mlNumRec = lOrigNumRec
            End Try
          End If

          If nPivotPointType = enuPivotPointType.PIVOT_BOTTOM Then
            nPivot = oCalc.IntegerData(enuZigZagArrays.ZIGZAG_BOTTOMS, nRec)
          ElseIf nPivotPointType = enuPivotPointType.PIVOT_TOP Then
            nPivot = oCalc.IntegerData(enuZigZagArrays.ZIGZAG_TOPS, nRec)
          Else
            ' Any other pivot type takes the larger of the bottom and top values at the record.
            nPivot = Math.Max(oCalc.IntegerData(enuZigZagArrays.ZIGZAG_BOTTOMS, nRec), oCalc.IntegerData(enuZigZagArrays.ZIGZAG_TOPS, nRec))
          End If

          Return nPivot
        End If

      Finally
        Call moDataLock.ReleaseWriterLock()
      End Try

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try

  End Function

  ''' <summary>
  ''' Only open, high, low and close are scaled; volume and open interest keep their values. With a
  ''' modifier of 0.01 a close of 1234 becomes 12.34.
  ''' </summary>
  Public Overrides Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
    Const ksPROCEDURE As String = "AdjustDPDataWithPriceModifier"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If
      Dim lRec As Integer

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try
        If mlNumRec = 0 Then
          Exit Sub
        End If

        For lRec = 0 To mlNumRec - 1
          mafClose(lRec) = mafClose(lRec) * fPriceModifier
          mafHigh(lRec) = mafHigh(lRec) * fPriceModifier
          mafLow(lRec) = mafLow(lRec) * fPriceModifier
          mafOpen(lRec) = mafOpen(lRec) * fPriceModifier
        Next lRec

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Sub

  Public Overrides Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
    Const ksPROCEDURE As String = "ReduceDPDataByEndDate"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If
      Dim lEndIndex As Integer

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try
        If mlNumRec = 0 Then
          'no data to reduce.
          Return False
        End If

        'if the reduce date is gt our last date then just exit since no data would be deleted anyway.
        If madDate(mlNumRec - 1) < dEndDate Then
          ' The last record is before dEndDate, so nothing would be removed.
          Return False
        End If

        'find the end date
        lEndIndex = FindRecordByDate(dEndDate)
        ' A negative index means the date was not found; index 0 would leave only the first
        ' record. Both leave the data unchanged.
        If lEndIndex <= 0 Then
          'didnt find it, or the EndDate would reduce all data, so just return false
          Return False
        End If

        ' True means the data now ends at dEndDate, whether or not anything was removed.
        If mlNumRec = lEndIndex + 1 Then
          'no data to reduce as our last date is the same as the end date
          Return True
        Else
          ' Records 0 through lEndIndex are kept. For example, 100 records with lEndIndex 59 leave
          ' 60.
          mlNumRec = lEndIndex + 1
          Call ResizeArrays(True, mlNumRec)
          Return True
        End If

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Function


  Public Overrides Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean
    Const ksPROCEDURE As String = "ReduceDataByStartDate"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If
      Dim lStartIndex As Integer

      moDataLock.AcquireWriterLock(TIMEOUT)
      Try
        If mlNumRec = 0 Then
          'no data to reduce.
          Return False
        End If

        'if the reduce date is lt our first date then just exit since no data would be deleted anyway.
        If madDate(0) > dStartDate Then
          ' The first record is after dStartDate, so nothing would be removed.
          Return False
        End If

        'find the start date
        lStartIndex = FindRecordByDate(dStartDate)
        ' Index 0 is already the first record, so there is nothing before it to drop.
        If lStartIndex <= 0 Then
          'didnt find it, or the StartDate would not reduce any data, so just return false
          Return False
        End If

        ' Passes the number of records from lStartIndex to the end; 100 records and lStartIndex 30
        ' give 70.
        Return ReduceData(mlNumRec - lStartIndex)

      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Function

  'routine to get a child data pointer of this data pointer.
  Public Function TryGetChildDP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer, ByRef oChildDP As CDP) As Boolean
    Const ksPROCEDURE As String = "GetChildDP"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If

      ' Returns False and leaves oChildDP as Nothing when no child exists for this key.
      Return mcolChildDPs.TryGetValue(PCKey(nPeriodicity, nCompression, nOffset), oChildDP)
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Function

  'routine to check whether a child data pointer of this data pointer exists.
  Public Function ContainsChildDP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer) As Boolean
    Const ksPROCEDURE As String = "GetChildDP"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If

      Return mcolChildDPs.ContainsKey(PCKey(nPeriodicity, nCompression, nOffset))
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Function

  'Creates a child dp, and adds it to the mcolChilds.
  Public Function AddChildDP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer, ByVal bLabelUpperInterval As Boolean) As CDP
    Const ksPROCEDURE As String = "AddChildDP"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If
      Dim sKey As String
      Dim oChild As CDP

      ' Same key format as TryGetChildDP and ContainsChildDP, so the child is found again under
      ' these three values.
      sKey = PCKey(nPeriodicity, nCompression, nOffset)
      ' The base periodicity is passed as PERIOD_INVALID with a base compression of 1.
      oChild = CreateChildDP(nPeriodicity, nCompression, enuPeriodicity.PERIOD_INVALID, 1, nOffset, bLabelUpperInterval)

      ' Any existing child under this key is dropped first. If creation fails, the key is left
      ' empty and Nothing is returned.
      If mcolChildDPs.ContainsKey(sKey) Then mcolChildDPs.Remove(sKey)
      If Not oChild Is Nothing Then mcolChildDPs.Add(sKey, oChild)

      Return oChild

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Function

  ''' <summary>
  ''' For the passed DP, determines the Bar Offset for the DP at which the dAlignToDate is matched.  
  ''' </summary> 
  Public Shared Function CalcAlignedDateOffset(ByVal oDP As CDP, _
                                               ByVal dAlignToDate As Date, _
                                               ByVal oAlignPeriod As VTUtility80.CPeriod, _
                                               ByVal bUpperIntervalLabel As Boolean, _
                                               ByRef nKey As Integer, _
                                               ByRef sSignalsName As String) As Integer


    '----------------------------------
    'What are the uses:
    'PRIMARY:
    'Crude data differences arise between the WSJ (Thur/Wed) and TTip (Thur/Fri) data and some aligning to a 
    '3/27 date slot may result from Thur to Wed data.  
    'We want 3/27 to be used as the key but in the case of WSJ the 3/27 data would come from Thursday, 
    'in the case of TTip the 3/27 data comes from Friday.  

    'SECONDARY:
    'Some data alignments may also arise because POMs for a particular periodicity may have a difference 
    'in the start dates of the POMs for any periodicity.   For example, a 30 min POM may start at 8:30 CDT
    'whereas a daily POM may start at 6:00CST.

    'NOTE: can not site align to POAs.
    '----------------------------------

    Const ksPROCEDURE As String = "CalcAlignedDateOffset"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If

      ' Seeded to 0 because it is passed into GetReferenceEx as the reference offset; after that
      ' it is reused for the bar count.
      Dim nOffset As Integer = 0

      Dim oRefPeriod As VTBase80.INSTradePeriodPC
      Dim dAlignDate As Date

      ' A tick-based align period is referenced on one-minute bars.
      If oAlignPeriod.BasePeriodicity = enuPeriodicity.PERIOD_TICK Then
        oRefPeriod = VTUtility80.modUtilityMain.goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, oDP.Exchange, _
                                                              oAlignPeriod.Periodicity, oAlignPeriod.Compression, _
                                                              enuPeriodicity.PERIOD_MINUTE, 1, _
                                                              0, nOffset, _
                                                              oDP.Periodicity, True, Nothing)
      Else
        oRefPeriod = VTUtility80.modUtilityMain.goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, oDP.Exchange, _
                                                             oAlignPeriod.Periodicity, oAlignPeriod.Compression, _
                                                             oAlignPeriod.BasePeriodicity, oAlignPeriod.BaseCompression, _
                                                             0, nOffset, _
                                                             oDP.Periodicity, True, Nothing)
      End If

      '1) For daily downto minute modifiers, we align the two daily POM date starts to use 
      '   for key generation.
      dAlignDate = oRefPeriod.MakeTradeDate(dAlignToDate)   'gives me the trade date used 
      ' The number of DP bars from the start of the align period up to dAlignToDate.
      nOffset = oDP.TradePeriodPC.NumTradeBarsBetween(dAlignDate, dAlignToDate)

      '2) For the gCrude case, with nCompression of 5 and nKey is retrieved with offset * Compression in 
      '   order to compensate for cases where intervals may be 5 min away instead of 1 min away.  
      '   This gives us an index from 0 to 4 for each Monday and compensates for Monday intensity when it is 
      '   5 min away prior to the friday 0 interval on the other DP. 
      Dim nOffsetXCompression As Integer = nOffset * oDP.Compression

      '----------------------------  MODS END 28Feb2008 ---------------------------------

      '5) Prepare to return the key for this record of the oDP being passed.
      If oAlignPeriod.Periodicity = enuPeriodicity.PERIOD_WEEKLY AndAlso oAlignPeriod.Compression = 1 _
        AndAlso oDP.Periodicity = enuPeriodicity.PERIOD_DAILY AndAlso oDP.Compression = 1 Then

        Dim nTempKey As DayOfWeek
        ' DayOfWeek counts Sunday as 0 and Monday as 1, so offset 0 maps to Monday and offset 4 to
        ' Friday.
        nTempKey = CType(1 + nOffsetXCompression, DayOfWeek)    'can use the dayofweek enum as our key for days since it is a zero relative system.
        If bUpperIntervalLabel Then
          ' The upper label moves back one day; offset 0 gives Sunday and offset 6 gives Saturday,
          ' and both wrap to Friday.
          nTempKey = nTempKey - 1
          If nTempKey = DayOfWeek.Sunday OrElse nTempKey = DayOfWeek.Saturday Then
            nTempKey = DayOfWeek.Friday
          End If
        End If

        nKey = CInt(nTempKey)
        ' The first three letters of the day name, such as "Wed".
        sSignalsName = nTempKey.ToString.Substring(0, 3)
      Else
        If oAlignPeriod.Periodicity = oDP.Periodicity Then
          Dim nTempKey As Integer   'will always be these periodicities, for which the key would be the offset
          If bUpperIntervalLabel Then
            ' The upper label moves back one DP bar and wraps to the last bar of the align period.
            ' For example, a 30-minute align over 5-minute bars gives 0 - 5 = -5, which wraps to
            ' 30 - 5 = 25.
            nTempKey = nOffsetXCompression - oDP.Compression
            If nTempKey < 0 Then
              nTempKey = CShort(oAlignPeriod.Compression - oDP.Compression)
            End If
          Else
            nTempKey = nOffsetXCompression
          End If

          sSignalsName = oAlignPeriod.ShortDescriptionTL & " + " & CStr(nTempKey)
          nKey = nTempKey
        Else
          Dim nTempKey As Integer
          If bUpperIntervalLabel Then
            nTempKey = nOffsetXCompression - oDP.Compression
            If nTempKey < 0 Then
              'Belongs to the prior BasePeriodicity bar in which this DP bar occurs in.  
              'Calculate a "the end of the basePeriodicity bar" to use.
              Dim dBaseEndDate As Date = oRefPeriod.NextTradeDate(dAlignDate)
              ' The width of the base bar in DP minutes. For example, 13 thirty-minute bars give
              ' 390, and the key becomes 390 - 30 = 360.
              Dim nNumUpperIntervals As Integer = oDP.TradePeriodPC.NumTradeBarsBetween(dAlignDate, dBaseEndDate) * oDP.Compression
              nTempKey = nNumUpperIntervals - oDP.Compression
            End If
          Else
            nTempKey = nOffsetXCompression
          End If
          sSignalsName = oAlignPeriod.ShortDescriptionTL & " + " & CStr(nTempKey)
          nKey = nTempKey
        End If
      End If

      ' The return value is the offset times the compression, not the key; 3 bars of 5 return 15.
      Return nOffsetXCompression

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    End Try
  End Function

  ''' <summary>
  ''' For the passed DP, determines the Bar Offset for the DP at which the dAlignToDate is matched.  
  ''' </summary>
  Public Shared Function CalcDPOffset(ByVal oDP As CDP, _
                                      ByVal dAlignToDate As Date, _
                                      ByVal oAlignPeriod As VTUtility80.CPeriod, _
                                      ByVal bUpperInterval As Boolean) As Integer


    '----------------------------------
    'What are the uses:
    'PRIMARY:
    'Crude data differences arise between the WSJ (Thur/Wed) and TTip (Thur/Fri) data and some aligning to a 
    '3/27 date slot may result from Thur to Wed data.  
    'We want 3/27 to be used as the key but in the case of WSJ the 3/27 data would come from Thursday, 
    'in the case of TTip the 3/27 data comes from Friday.  

    'SECONDARY:
    'Some data alignments may also arise because POMs for a particular periodicity may have a difference 
    'in the start dates of the POMs for any periodicity.   For example, a 30 min POM may start at 8:30 CDT
    'whereas a daily POM may start at 6:00CST.

    'NOTE: can not site align to POAs.
    '----------------------------------

    Const ksPROCEDURE As String = "CalcDPOffset"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If

      Dim nOffset As Integer = 0

      Dim oRefPeriod As VTBase80.INSTradePeriodPC
      Dim dAlignDate As Date

      If oAlignPeriod.BasePeriodicity = enuPeriodicity.PERIOD_TICK Then
        oRefPeriod = VTUtility80.modUtilityMain.goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, oDP.Exchange, _
                                                              oAlignPeriod.Periodicity, oAlignPeriod.Compression, _
                                                              enuPeriodicity.PERIOD_MINUTE, 1, _
                                                              0, nOffset, _
                                                              oDP.Periodicity, True, Nothing)
      Else
        oRefPeriod = VTUtility80.modUtilityMain.goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, oDP.Exchange, _
                                                             oAlignPeriod.Periodicity, oAlignPeriod.Compression, _
                                                             oAlignPeriod.BasePeriodicity, oAlignPeriod.BaseCompression, _
                                                             0, nOffset, _
                                                             oDP.Periodicity, True, Nothing)
      End If

      '1) For daily downto minute modifiers, we align the two daily POM date starts to use 
      '   for key generation.
      dAlignDate = oRefPeriod.MakeTradeDate(dAlignToDate)   'gives me the trade date used 
      nOffset = oDP.TradePeriodPC.NumTradeBarsBetween(dAlignDate, dAlignToDate)

      '2) For the gCrude case, with nCompression of 5 and nKey is retrieved with offset * Compression in 
      '   order to compensate for cases where intervals may be 5 min away instead of 1 min away.  
      '   This gives us an index from 0 to 4 for each Monday and compensates for Monday intensity when it is 
      '   5 min away prior to the friday 0 interval on the other DP. 
      Dim nOffsetXCompression As Integer = nOffset * oDP.Compression

      Dim nTempOffset As Integer

      '----------------------------  MODS END 28Feb2008 ---------------------------------



      '5) Prepare to return the key for this record of the oDP being passed.
      If oAlignPeriod.Periodicity = enuPeriodicity.PERIOD_WEEKLY AndAlso oAlignPeriod.Compression = 1 _
        AndAlso oDP.Periodicity = enuPeriodicity.PERIOD_DAILY AndAlso oDP.Compression = 1 Then
        nTempOffset = nOffsetXCompression
        If bUpperInterval Then
          nTempOffset += 1

          ' Five daily slots per week: offset 4 + 1 = 5 wraps to 0.
          If nTempOffset >= 5 Then
            nTempOffset = 0
          End If
        End If
      Else
        If oAlignPeriod.Periodicity = oDP.Periodicity Then
          'will always be these periodicities, for which the key would be the offset
          If bUpperInterval Then
            ' For example, a 30-minute align over 5-minute bars gives offset 25 + 5 = 30, which
            ' wraps to 0.
            nTempOffset = nOffsetXCompression + oDP.Compression
            If nTempOffset >= oAlignPeriod.Compression Then
              nTempOffset = 0
            End If
          Else
            nTempOffset = nOffsetXCompression
          End If
        Else
          If bUpperInterval Then
            'determine the nOffsetXCompression based on the base of the oAlignPeriod.
            'the dAlignDate will already be set to the date start of the bAlignPeriod.
            'find the dNextDate
            Dim dCur As Date = oRefPeriod.MakeTradeDate(oDP.Date(oDP.NumRec - 1)) 'should be start of current oAlign Period
            Dim dNext As Date = oRefPeriod.NextTradeDate(dCur)
            ' For example, 13 thirty-minute bars give 390, so offset 360 + 30 wraps to 0.
            Dim lByBars As Integer = oDP.TradePeriodPC.NumTradeBarsBetween(dCur, dNext) * oDP.Compression

            nTempOffset = nOffsetXCompression + oDP.Compression
            If nTempOffset >= lByBars Then
              nTempOffset = 0
            End If
          Else
            nTempOffset = nOffsetXCompression
          End If
        End If
      End If

      Return nTempOffset

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    End Try
  End Function

  ''' <summary>
  ''' Builds a child that shares this DP's symbol, profit and option data, with cloned bars, and
  ''' optionally moves its dates to the end of each upper interval. If an error is logged, the
  ''' function returns Nothing.
  ''' </summary>
  Private Function CreateChildDP(ByVal nPeriodicity As enuPeriodicity, _
                                 ByVal nCompression As Short, _
                                 ByVal nBasePeriodicity As enuPeriodicity, _
                                 ByVal nBaseCompression As Short, _
                                 ByVal nOffset As Integer, _
                                 ByVal bDatesToUpperInterval As Boolean) As CDP

    Const ksPROCEDURE As String = "CreateChildDP"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If
      'create a pc object for the passed child pc
      Dim oChildDP As New CDP

      ' A negative offset is treated as 0.
      If nOffset < 0 Then nOffset = 0

      'I need the basePeriodicity
      Dim oRefPeriod As VTBase80.INSTradePeriodPC = VTUtility80.modUtilityMain.goTradePeriodMgr.GetReferenceEx(msSymbol, _
                                                              msCountry, msExchange, _
                                                              nPeriodicity, nCompression, _
                                                              nBasePeriodicity, nBaseCompression, _
                                                              0, nOffset, _
                                                              moPeriod.Periodicity, False, Nothing)


      'initialize the pc with the same symbol country and exchange info.
      Call oChildDP.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, _
                               New VTUtility80.CPeriod(nPeriodicity, nCompression), oRefPeriod, moDPMgr, moCOTCmdtyData, moSeasonalityData, True)

      'Set profit data and option data
      oChildDP.ProfitData = Me.ProfitData
      oChildDP.OptionData = Me.OptionData

      'add the data to the DP and resize its arrays
      Call oChildDP.AddBarsToDP(mlNumRec, CType(mafOpen.Clone, Single()), CType(mafHigh.Clone, Single()), CType(mafLow.Clone, Single()), _
                                CType(mafClose.Clone, Single()), CType(mafVolume.Clone, Single()), CType(madDate.Clone, Date()), _
                                CType(mafOpenInt.Clone, Single()))
      Call oChildDP.ResizeArrays(True, oChildDP.NumRec)

      'adjust our alignment dates so they are on the proper date.  The $ and D alignment dates are 
      'usually biased on the first day of the week of intraday data, need to put them to the last day
      'of that week.   The actual aligning and offset calcs will use the proper date.
      If bDatesToUpperInterval Then
        Dim nNewDateOffset As Integer
        If nPeriodicity = enuPeriodicity.PERIOD_WEEKLY AndAlso nCompression = 1 AndAlso _
          moPeriod.Periodicity = enuPeriodicity.PERIOD_DAILY AndAlso moPeriod.Compression = 1 Then
          ' Moves back one daily slot; offset 0 wraps to 4, the fifth day.
          nNewDateOffset = nOffset - 1
          If nNewDateOffset < 0 Then nNewDateOffset = 4
        ElseIf nPeriodicity = moPeriod.Periodicity Then
          nNewDateOffset = nOffset - moPeriod.Compression
          'new 09Jan2008 - for 5min- we me 8:00 and 8:05.  8:00 positions datecode are 5 min later.
          'This will allow for proper labelling
          If nNewDateOffset < 0 Then
            ' For example, a 30-minute child over 5-minute bars at offset 0 gives -5, which wraps
            ' to 30 - 5 = 25, so the 8:00 bar is labelled 5 minutes later.
            nNewDateOffset = nCompression - moPeriod.Compression
          End If
        Else    'same as above
          nNewDateOffset = nOffset - moPeriod.Compression
          If nNewDateOffset < 0 Then
            'Belongs to the prior BasePeriodicity bar in which this DP bar occurs in.  
            'Calculate a "the end of the basePeriodicity bar" to use.
            Dim dBaseEndDate As Date = oRefPeriod.NextTradeDate(oChildDP.Date(oChildDP.NumRec - 1))
            Dim nNumUpperIntervals As Integer = moTradePeriodPC.NumTradeBarsBetween(oChildDP.Date(oChildDP.NumRec - 1), dBaseEndDate) * moPeriod.Compression
            nNewDateOffset = nNumUpperIntervals - moPeriod.Compression
          End If
        End If

        'get the new trade period pc 
        Dim oTradePeriodPC As VTBase80.INSTradePeriodPC = VTUtility80.modUtilityMain.goTradePeriodMgr.GetReferenceEx(msSymbol, _
                                                                      msCountry, msExchange, _
                                                                      nPeriodicity, nCompression, _
                                                                      nBasePeriodicity, nBaseCompression, _
                                                                      0, nNewDateOffset, _
                                                                      moPeriod.Periodicity, False, Nothing)
        Dim lRec As Integer
        For lRec = 0 To oChildDP.NumRec - 1
          'set the date back by the number of cDP.compression-bars.
          oChildDP.SetDate(lRec, oTradePeriodPC.NextTradeDate(oChildDP.Date(lRec)))
        Next
      End If

      Return oChildDP

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Function

  ''' <summary>
  ''' If an error is logged, the function returns Nothing.
  ''' </summary>
  Private Function CreateChildDPWeekly(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dAlignToDate As Date) As CDP
    'FUNCTION:       CreateChildDPWeekly()
    'DESCRIPTION:    returns a new cDP object.
    '                 Creates a weekly DP using daily data, starting at the given align date.  
    '                 Assumes that the periodicity is PERIOD_WEEKLY, compression is 1 week.
    '                 Assumes that the DP is Daily, 1 day period.
    '                 Returns nothing if these conditions aren't met.
    '                 Data could end up being less than 5 days in a week.
    'Calls:          AddBar(),
    'Input:          nPeriodicity -- The type of period on which the DP is to be based
    '                nCompression -- The size of a bar of nPeriodicity
    'Returns:        cDP object

    Const ksPROCEDURE As String = "CreateChildDPWeekly"

    Dim sTrace As String = String.Empty
    Try
#If DEBUGON Then
      sTrace = cModElementTags.DP_MARKETDAY & ksMO & ksPROCEDURE
      Call PROCEDURE_ENTRY(sTrace)
#End If

      Dim fOpen As Single
      Dim fHigh As Single
      Dim fLow As Single
      Dim fClose As Single
      ' NaN marks that no week is open; the next record starts a new week and seeds its open,
      ' high, low, volume and open interest.
      Dim fOpenInt As Single = Single.NaN
      Dim fVolume As Single
      Dim nItem As Integer
      Dim nStartItem As Integer = -1

      ' Only a daily-1 source and a weekly-1 target are handled; anything else returns Nothing
      ' without building a child.
      If Not ((moPeriod.Periodicity = enuPeriodicity.PERIOD_DAILY) And (moPeriod.Compression = 1) And (nPeriodicity = enuPeriodicity.PERIOD_WEEKLY) And (nCompression = 1)) Then
        CreateChildDPWeekly = Nothing
        Exit Function
      End If

      'Expecting DP symbol, country, exchange, and tradehistory to be already set.
      'Columns are assumed to be the same as in the daily DP. 
      'Set up a temporary period on which to base this DP.
      Dim span As New TimeSpan(7, 0, 0, 0)

      'create a pc object for the passed child pc
      Dim oChildDP As New CDP

      Dim oTPPC As VTBase80.INSTradePeriodPC
      oTPPC = moDPMgr.GetTradePeriod(msSymbol, msCountry, msExchange, nPeriodicity, nCompression)

      'initialize the pc with the same symbol country and exchange info.
      Call oChildDP.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, _
                               New VTUtility80.CPeriod(nPeriodicity, nCompression), oTPPC, _
                               moDPMgr, moCOTCmdtyData, moSeasonalityData, True)

      'Set profit data and option data
      oChildDP.ProfitData = Me.ProfitData
      oChildDP.OptionData = Me.OptionData

      For nItem = 0 To mlNumRec - 1

        If Single.IsNaN(fOpenInt) Then
          fOpen = mafOpen(nItem)
          fHigh = mafHigh(nItem)
          fLow = mafLow(nItem)
          fOpenInt = mafOpenInt(nItem)
          fVolume = mafVolume(nItem)
          nStartItem = nItem
        Else
          If mafHigh(nItem) > fHigh Then
            fHigh = mafHigh(nItem)
          End If
          If mafLow(nItem) < fLow Then
            fLow = mafLow(nItem)
          End If
          fVolume += mafVolume(nItem)
        End If
        ' The week's close is always the close of its latest day.
        fClose = mafClose(nItem)

        ' A week closes on the day whose weekday matches dAlignToDate, or when the next record is
        ' 7 or more days after the week's first day. For example, with a Friday align and no
        ' Friday record, a week that began Monday closes on Thursday when the next record is the
        ' following Monday.
        If (madDate(nItem).DayOfWeek = dAlignToDate.DayOfWeek) OrElse ((nItem < mlNumRec - 1) AndAlso (madDate(nItem + 1) >= (madDate(nStartItem) + span))) Then
          'new period; record the current data
          oChildDP.AddBar(madDate(nItem), malTBO(nItem), fOpen, fHigh, fLow, fClose, fVolume, 0, False)
          fOpenInt = Single.NaN
          nStartItem = -1
        End If
      Next nItem
      ' A partial week left open at the end is still added. After the loop nItem equals mlNumRec,
      ' so nItem - 1 is the last record; with no records the loop never runs and nothing is added.
      If Not Single.IsNaN(fOpenInt) Then
        oChildDP.AddBar(madDate(nItem - 1), malTBO(nItem - 1), fOpen, fHigh, fLow, fClose, fVolume, 0, False)
      End If

      Call oChildDP.ResizeArrays(True, oChildDP.NumRec)

      CreateChildDPWeekly = oChildDP

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTrace)
#Region "Error"
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
#End Region
    Finally
#If DEBUGON Then
      Call PROCEDURE_EXIT(sTrace)
#End If
    End Try
  End Function

  Private Function PCKey(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer) As String
    ' For example, offset 3, periodicity value 4 and compression 5 give "3;4;5".
    Return nOffset.ToString & ";" & CInt(nPeriodicity).ToString & ";" & nCompression.ToString
  End Function

End Class
