' Provides comparison with tolerance and a few small numeric helpers. Price comparison goes
' through CompareSingles with the fixed PRICE_EPSILON. The mixed Single/Double comparers widen the
' Single and call CompareDoubles, which uses DEFAULT_DOUBLE_PRECISION when the precision given is
' not positive. All comparers return -1, 0 or 1. GetDPPricePrecission uses NumDecimals to choose
' how many decimals to show for a data provider's prices. Every routine wraps its body in a Try
' whose FilterNativeException filter gathers native error text for LogError; when an exception
' passes that filter, it is logged and the function returns its type's default value, 0 or False.
#Region "Imports"
Imports VTBase80
#End Region

Public Module modMathUtils
#Region "Public Properties"
    ''' <summary>
    ''' This is an absolute tolerance: prices less than 0.01 apart count as equal. CompareSinglesPct
    ''' reuses it on fractions, where it amounts to one percentage point.
    ''' </summary>
    Public Const PRICE_EPSILON As Single = 0.01
    ''' <summary>
    ''' CompareDoubles uses this in place of any precision that is zero or negative.
    ''' </summary>
    Public Const DEFAULT_DOUBLE_PRECISION As Double = 0.00001
#End Region

#Region "Methods"
    ''' <summary>
    ''' I a robust comparator for single precission prices
    ''' comparison. Needed because of layered rounding that
    ''' occurs during data manipulations.
    ''' </summary>
    ''' <param name="fPrice1">First price for comparison</param>
    ''' <param name="fPrice2">Second price for comparison</param>
    ''' <returns>-1 if first is smaller, 0 if equal, 1 if first is bigger</returns>
    ''' <remarks></remarks>
    Public Function ComparePrices(fPrice1 As Single, fPrice2 As Single) As Integer
        Dim sProcName As String = "ComparePrices"
        Dim sNatError As String = String.Empty

        Try
            ' Example: 10.004 against 10.0 gives a delta of 0.004, which is below 0.01, so the
            ' result is 0; 10.02 against 10.0 gives 1.
            ComparePrices = CompareSingles(fPrice1, fPrice2, PRICE_EPSILON)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                        "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function
    Public Function CompareDoubleToSingle(dDouble As Double, fSingle As Single, dPrecision As Double) As Integer
        Dim sProcName As String = "CompareDoubleToSingle"
        Dim sNatError As String = String.Empty

        Try
            ' The Single widens to Double without loss, so the test runs in Double arithmetic.
            ' Example: 0.1 as a Single widens to about 0.10000000149, which compared with 0.1 at
            ' precision 1e-5 gives 0.
            CompareDoubleToSingle = CompareDoubles(dDouble, fSingle, dPrecision)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function

    Public Function CompareSingleToDouble(fSingle As Single, dDouble As Double, dPrecision As Double) As Integer
        Dim sProcName As String = "CompareSingleToDouble"
        Dim sNatError As String = String.Empty

        Try
            ' The argument order is kept, so the sign of the result says where fSingle lies
            ' relative to dDouble.
            CompareSingleToDouble = CompareDoubles(fSingle, dDouble, dPrecision)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function

    Public Function CompareSingles(fValue1 As Single, fValue2 As Single, fPrecission As Single) As Integer
        Dim sProcName As String = "CompareSingles"
        Dim sNatError As String = String.Empty

        Try
            Dim dDelta As Single

            ' The delta is computed in Single, and the test is strictly less-than, so a difference
            ' exactly equal to the precision is not counted as equal. Unlike CompareDoubles, the
            ' precision is used as given.
            dDelta = fValue1 - fValue2
            If Math.Abs(dDelta) < fPrecission Then
                CompareSingles = 0
            ElseIf dDelta < 0 Then
                CompareSingles = -1
            Else
                CompareSingles = 1
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
            "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function

    Public Function CompareDoubles(dValue1 As Double, dValue2 As Double, dPrecision As Double) As Integer
        Dim sProcName As String = "CompareDoubles"
        Dim sNatError As String = String.Empty

        Try
            Dim dDelta As Double

            ' dPrecision is passed ByVal, so replacing it here does not change the caller's value.
            If dPrecision <= 0 Then dPrecision = DEFAULT_DOUBLE_PRECISION

            dDelta = dValue1 - dValue2
            ' Example: 1.000004 against 1.0 with precision 0 falls back to 1e-5, so the result is
            ' 0; 1.00002 against 1.0 gives 1.
            If Math.Abs(dDelta) < dPrecision Then
                CompareDoubles = 0
            ElseIf dDelta < 0 Then
                CompareDoubles = -1
            Else
                CompareDoubles = 1
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function
    ''' <summary>
    ''' This function is used by indicators during out of the money testing.
    ''' the purpose is to determine price factor at every record in
    ''' idp based on the volatility of the last 50 records.
    ''' </summary>
    ''' <param name="oDP">Data provider to be tested</param>
    ''' <param name="nRec">Record in the data provider to be tested</param>
    ''' <returns>Decimals to be used for price output corresponding to the price range</returns>
    ''' <remarks>The function checks only the Close price and assume average
    ''' 50 record volatility</remarks>
    Public Function GetDPPricePrecission(oDP As VTBase80.CNSDPBase, nRec As Integer) As Integer
        Dim sProcName As String = "GetDPPricePrecission"
        Dim sNatError As String = String.Empty

        Try
            Dim nMaxDecimals As Integer
            Dim fPrice As Single


            ' A record number that is negative or past the last record returns 2 without reading
            ' any prices.
            If nRec < 0 Or nRec >= oDP.NumRec Then
                GetDPPricePrecission = 2
            Else
                ' This takes the most decimals found among the open, high, low and close of record
                ' nRec. NumDecimals caps each count at 8.
                nMaxDecimals = Math.Max(NumDecimals(oDP.Open(nRec)), NumDecimals(oDP.High(nRec)))
                nMaxDecimals = Math.Max(nMaxDecimals, NumDecimals(oDP.Low(nRec)))
                nMaxDecimals = Math.Max(NumDecimals(oDP.Close(nRec)), nMaxDecimals)
                ' The price band comes from the close of the last record, not of nRec. Example: if
                ' that close is 1.5, the minimum is 4; at 5 it is 3; at 150 it is 2. If record
                ' nRec has a low of 149.125, its 3 decimals raise the result from 2 to 3.
                fPrice = oDP.Close(oDP.NumRec - 1)

                Select Case True
                    Case fPrice < 2
                        GetDPPricePrecission = Math.Max(4, nMaxDecimals)
                    Case fPrice < 10
                        GetDPPricePrecission = Math.Max(3, nMaxDecimals)
                    Case Else
                        GetDPPricePrecission = Math.Max(2, nMaxDecimals)
                End Select
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function

    Public Function MakePercent(fValue As Single) As Single
        Dim sProcName As String = "MakePercent"
        Dim sNatError As String = String.Empty

        Try
            ' This turns a ratio into a percent change: 1.05 gives about 5, and 0.97 gives about
            ' -3.
            MakePercent = (fValue - 1!) * 100!
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                        "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function

    Public Function CompareSinglesPct(fValue1 As Single, fValue2 As Single, fMaxPct As Single) As Integer
        Dim sProcName As String = "CompareSinglesPct"
        Dim sNatError As String = String.Empty

        Try
            Dim dDelta As Single

            ' This is the relative change from fValue1 to fValue2 as a fraction, so fMaxPct is
            ' also a fraction, such as 0.05 for 5 percent.
            dDelta = (fValue2 - fValue1) / fValue1
            ' Example with fMaxPct 0.05: 100 to 103 gives 0; 100 to 110 gives 1; 100 to 90 gives
            ' -1. From 100 to 105.5 the change is 0.055, within PRICE_EPSILON of the limit, so the
            ' result is still 0.
            If CompareSingles(Math.Abs(dDelta), fMaxPct, PRICE_EPSILON) <= 0 Then
                CompareSinglesPct = 0
            ElseIf dDelta < 0 Then
                CompareSinglesPct = -1
            Else
                CompareSinglesPct = 1
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
            "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function

    Public Sub IntRangeCheck(ByRef val As Integer, min As Integer, max As Integer)
        Dim sProcName As String = "IntRangeCheck"
        Dim sNatError As String = String.Empty

        Try
            ' The maximum is applied first and the minimum second, so when min is greater than max
            ' the result is min. Example with range 1 to 10: 15 becomes 10, and -3 becomes 1.
            If val > max Then val = max
            If val < min Then val = min
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
            "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Sub

    Public Function Factorial(nBase As Integer) As Double
        Dim sProcName As String = "Factorial"
        Dim sNatError As String = String.Empty

        Try
            Dim nC As Integer
            Dim dRes As Double

            ' The loop counts down and does not run when nBase is below 2, so 0, 1 and negative
            ' inputs all give 1. An input of 5 gives 5*4*3*2, which is 120. The Double result
            ' holds values beyond the Integer range, such as 13!, which is 6227020800.
            dRes = 1.0
            For nC = nBase To 2 Step -1
                dRes *= nC
            Next
            Factorial = dRes
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
            "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function

    Public Function IsBool(sData As String) As Boolean
        Dim sProcName As String = "IsBool"
        Dim sNatError As String = String.Empty

        Try
            ' The match against Boolean.FalseString and Boolean.TrueString ignores case, so "TRUE"
            ' and "false" pass, but " true" and "1" do not. Or evaluates both StrComp calls.
            IsBool = StrComp(Boolean.FalseString, sData, CompareMethod.Text) = 0 Or StrComp(Boolean.TrueString, sData, CompareMethod.Text) = 0
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
            "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function

    Public Function NumDecimals(ByVal fNumber As Double) As Integer
        Dim sProcName As String = "NumDecimals"
        Dim sNatError As String = String.Empty

        Try
            Dim nRes As Integer
            ' The value is multiplied by 10 until its Single-rounded form has no fractional part
            ' above 1e-8, with a cap of 8 steps. Example: 1.25 becomes 12.5, then 125, giving 2.
            ' Whole numbers give 0, and a repeating fraction stops at 8.
            While nRes < 8 And Math.Abs(CSng(fNumber) - Math.Floor(CSng(fNumber))) > 0.00000001
                fNumber *= 10
                nRes += 1
            End While
            NumDecimals = nRes
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNatError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
            "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNatError, False)
        End Try
    End Function
#End Region
End Module
