Option Strict Off
Option Explicit On

Imports VTBase80.modOTError
Imports VTUtility80

Public Module modPrimateUtils

    ''' <summary>
    ''' Only futures are rewritten; every other symbol type comes back unchanged. The callers below
    ''' strip exactly two trailing characters, so the ".." suffix must stay two characters long.
    ''' </summary>
    Public Function SymbolPrimateToDalriza(sSymbol As String, nSymbolType As VTBase80.enuSymbolType) As String
    ' Converts a symbol from the Primate format to the internal format
    ' Primate:      '/BOM5  '/BOMQ5
    ' Internal:     BOM.05  .BOMQ05
    ' Primate:      '/BO5  '/BOQ5   (Both of the following are used.)
    ' Internal:     BO.05    .BOQ05

        Dim sErrorString As String = String.Empty

        Try
            Select Case nSymbolType
                Case VTBase80.enuSymbolType.enuFuture
                    If GalteRix.IsPrimateContinuousContract(sSymbol) Then
                        ' This ".." suffix marks a continuous contract.
                        ' LoadContinuousContractHistory and DetermineContinuousContractEndDate
                        ' expect it.
                        SymbolPrimateToDalriza = GetPrimateContinuousContractBase(sSymbol) & ".."
                    Else
                        SymbolPrimateToDalriza = FutureContractPrimateToDalriza(sSymbol)
                    End If

                Case Else
                    SymbolPrimateToDalriza = sSymbol

            End Select

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErrorString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & _
                  vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorString, _
                  False)
        End Try

    End Function

    Public Function FutureContractPrimateToDalriza(sSymbol As String) As String
    ' Converts a future contract from the Primate format to the internal format
    ' Primate:      '/BOM5  '/BOMQ5
    ' Internal:     BOM.05  .BOMQ05
    ' Primate:      '/BO5  '/BOQ5   (Both of the following are used.)
    ' Internal:     BO.05    .BOQ05

        Dim sErrorString As String = String.Empty

        Try
            Dim sRoot As String
            Dim sMonthCode As String
            Dim sYear As String

            ' parse the Primate symbol into root, month code and year
            ParseFutureContract(sSymbol, sRoot, sMonthCode, sYear)

            ' The full year is kept behind a leading dot. If parsing yields root "BO", month
            ' "Q" and year "05", the result is ".BOQ05".
            FutureContractPrimateToDalriza = "." & sRoot & sMonthCode & sYear

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErrorString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & _
                  vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorString, _
                  False)
        End Try

    End Function

    ''' <summary>
    ''' Only the first character is examined, and case is ignored, so "h" and "Hxyz" both give
    ''' "Mar". An empty string throws at Chars(0).
    ''' </summary>
    Public Function MonthCodeToCalendar(sMonthCode As String) As String
    '=================================================================================
    ' Converts Primate Month code (H) to Calendar Month (Mar)
    ' If the Month code is not one of the standard ones, throws an exception.
    '=================================================================================

        Dim sErrorString As String = String.Empty

        Try

        Select Case Char.ToUpper(sMonthCode.Chars(0))
            Case "F"c
                MonthCodeToCalendar = "Jan"
            Case "G"c
                MonthCodeToCalendar = "Feb"
            Case "H"c
                MonthCodeToCalendar = "Mar"
            Case "J"c
                MonthCodeToCalendar = "Apr"
            Case "K"c
                MonthCodeToCalendar = "May"
            Case "M"c
                MonthCodeToCalendar = "Jun"
            Case "N"c
                MonthCodeToCalendar = "Jul"
            Case "Q"c
                MonthCodeToCalendar = "Aug"
            Case "U"c
                MonthCodeToCalendar = "Sep"
            Case "V"c
                MonthCodeToCalendar = "Oct"
            Case "X"c
                MonthCodeToCalendar = "Nov"
            Case "Z"c
                MonthCodeToCalendar = "Dec"
            Case Else
                ' This throw happens inside the Try. If the filter accepts it, the error is logged
                ' and the caller gets Nothing instead of the exception.
                Throw New CException("Invalid month code: " & sMonthCode)
        End Select

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErrorString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & _
                  vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorString, _
                  False)
        End Try

    End Function

    ''' <summary>
    ''' Expects tSymbol.sSymbol to end in "..". It loads both "/root" and "root.CC" and returns
    ''' whichever set is more current. Symbols shorter than two characters throw in Substring.
    ''' </summary>
    Public Function LoadContinuousContractHistory(tSymbol As TypeSymbol, dEndDate As Date, _
        nMaxNumBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean

        Dim atHistoricalBars() As TypeBar
        Dim atCCHistoricalBars() As TypeBar
        Dim nNumHistoricalBars As Integer
        Dim nNumCCHistoricalBars As Integer
        Dim sCCSymbol As String
        Dim sHistoricalSymbol As String
        Dim sErrorString As String = String.Empty

        Try

            ' Strip off the trailing ".."
            sCCSymbol = tSymbol.sSymbol.Substring(0, tSymbol.sSymbol.Length - 2)

            ' Load the historical data (this will produce an exception if the historical
            '   symbol is not authorized or if it is invalid)
            sHistoricalSymbol = "/" & sCCSymbol
            ' tSymbol is passed ByVal, but if TypeSymbol is a class, this rewrite is visible to
            ' the caller.
            tSymbol.sSymbol = sHistoricalSymbol
            LoadHistory(tSymbol, dEndDate, nMaxNumBars, atHistoricalBars, nNumHistoricalBars)

            ' Load the CC data (this will produce an exception if the CC symbol
            '  is not authorized or invalid)
            sCCSymbol = sCCSymbol & ".CC"
            tSymbol.sSymbol = sCCSymbol
            LoadHistory(tSymbol, dEndDate, nMaxNumBars, atCCHistoricalBars, nNumCCHistoricalBars)

            ' Selection order: a set with bars beats an empty one. Then the later last-bar date
            ' wins, then the larger bar count. A full tie takes the CC set.
            ' DetermineContinuousContractEndDate repeats these rules, so change both together.
            If nNumHistoricalBars = 0 And nNumCCHistoricalBars = 0 Then
                ' Both sources are empty: the result is a zero-length array and False.
                ReDim atBars(-1)
                nNumBars = 0
                LoadContinuousContractHistory = False
                Exit Function

            ElseIf nNumCCHistoricalBars = 0 Then
                atBars = atHistoricalBars
                nNumBars = nNumHistoricalBars

            ElseIf nNumHistoricalBars = 0 Then
                atBars = atCCHistoricalBars
                nNumBars = nNumCCHistoricalBars

            ElseIf atCCHistoricalBars(nNumCCHistoricalBars - 1).dDate > _
                atHistoricalBars(nNumHistoricalBars - 1).dDate Then
                    atBars = atCCHistoricalBars
                    nNumBars = nNumCCHistoricalBars

            ElseIf atHistoricalBars(nNumHistoricalBars - 1).dDate > _
                    atCCHistoricalBars(nNumCCHistoricalBars - 1).dDate Then
                atBars = atHistoricalBars
                nNumBars = nNumHistoricalBars

            ElseIf nNumCCHistoricalBars > nNumHistoricalBars Then
                atBars = atCCHistoricalBars
                nNumBars = nNumCCHistoricalBars

            ElseIf nNumHistoricalBars > nNumCCHistoricalBars Then
                atBars = atHistoricalBars
                nNumBars = nNumHistoricalBars

            Else
                atBars = atCCHistoricalBars
                nNumBars = nNumCCHistoricalBars

            End If

            LoadContinuousContractHistory = True

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErrorString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & _
                  vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorString, _
                  False)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same selection rules as LoadContinuousContractHistory, but loads the full history
    ''' of both symbols.
    ''' </summary>
    Public Function DetermineContinuousContractEndDate(tSymbol As TypeSymbol, ByRef tCCSymbol As TypeSymbol, _
        ByRef dEndDate As Date) As Boolean
    ' Determine which symbol (CC or historical) has the more recent data.
    ' Return this symbol and the end date as of which it was available.

        Dim atHistoricalBars() As TypeBar
        Dim atCCHistoricalBars() As TypeBar
        Dim nNumHistoricalBars As Integer
        Dim nNumCCHistoricalBars As Integer
        Dim sCCSymbol As String
        Dim sHistoricalSymbol As String
        Dim sErrorString As String = String.Empty

        Try

            ' Strip off the trailing ".."
            sCCSymbol = tSymbol.sSymbol.Substring(0, tSymbol.sSymbol.Length - 2)
            ' Taken before sSymbol is rewritten below. The chosen branch then replaces only
            ' tCCSymbol.sSymbol, so the other fields carry over from the input.
            tCCSymbol = tSymbol

            ' Load the historical data (this will produce an exception if the historical
            '   symbol is not authorized or if it is invalid)
            sHistoricalSymbol = "/" & sCCSymbol
            tSymbol.sSymbol = sHistoricalSymbol
            ' Date.MaxValue and Integer.MaxValue request all available bars, so the last bar is
            ' the newest the source has.
            LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, atHistoricalBars, nNumHistoricalBars)

            ' Load the CC data (this will produce an exception if the CC symbol
            '  is not authorized or invalid)
            sCCSymbol = sCCSymbol & ".CC"
            tSymbol.sSymbol = sCCSymbol
            LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, atCCHistoricalBars, nNumCCHistoricalBars)

            ' Neither source has data, so Date.MinValue and False are returned. If an exception is
            ' filtered and logged, False is also returned.
            If nNumHistoricalBars = 0 And nNumCCHistoricalBars = 0 Then
                dEndDate = Date.MinValue
                DetermineContinuousContractEndDate = False
                Exit Function

            ElseIf nNumCCHistoricalBars = 0 Then
                tCCSymbol.sSymbol = sHistoricalSymbol
                dEndDate = atHistoricalBars(nNumHistoricalBars - 1).dDate

            ElseIf nNumHistoricalBars = 0 Then
                tCCSymbol.sSymbol = sCCSymbol
                dEndDate = atCCHistoricalBars(nNumCCHistoricalBars - 1).dDate

            ElseIf atCCHistoricalBars(nNumCCHistoricalBars - 1).dDate > _
                atHistoricalBars(nNumHistoricalBars - 1).dDate Then
                tCCSymbol.sSymbol = sCCSymbol
                dEndDate = atCCHistoricalBars(nNumCCHistoricalBars - 1).dDate

            ElseIf atHistoricalBars(nNumHistoricalBars - 1).dDate > _
                    atCCHistoricalBars(nNumCCHistoricalBars - 1).dDate Then
                tCCSymbol.sSymbol = sHistoricalSymbol
                dEndDate = atHistoricalBars(nNumHistoricalBars - 1).dDate

            ElseIf nNumCCHistoricalBars > nNumHistoricalBars Then
                tCCSymbol.sSymbol = sCCSymbol
                dEndDate = atCCHistoricalBars(nNumCCHistoricalBars - 1).dDate

            ElseIf nNumHistoricalBars > nNumCCHistoricalBars Then
                tCCSymbol.sSymbol = sHistoricalSymbol
                dEndDate = atHistoricalBars(nNumHistoricalBars - 1).dDate

            Else
                tCCSymbol.sSymbol = sCCSymbol
                dEndDate = atCCHistoricalBars(nNumCCHistoricalBars - 1).dDate

            End If

            DetermineContinuousContractEndDate = True

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErrorString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & _
                  vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorString, _
                  False)
        End Try

    End Function

End Module
