Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTBase80.modOTError

''' <summary>
''' Every helper catches only exceptions accepted by FilterNativeException, and logs them with
''' native stack info. The return value is then never assigned, so a logged failure yields 0 or
''' False. For the compare helpers, 0 means "equal". Other exceptions pass to the caller.
''' </summary>
Public Module modMathUtils
#Region "Constants"
    ''' <summary>
    ''' Prices closer than this count as equal: 10.004 against 10.0 compares as 0.
    ''' </summary>
    Public Const PRICE_EPSILON As Single = 0.01

    ' WARNING!!! This value must be less than PRECISION_OF_DOUBLE_CORRECTION used
    ' in VTChartXL.Scaler module (it is used there to correct double values which
    ' are out of double precision). This is done to make sure that the scaler uses
    ' grid lines calculated using correct double when it decides which grid lines
    ' are suitable for labeling and when it pads scale accordingly.
    Public Const DEFAULT_DOUBLE_PRECISION As Double = 0.00001
#End Region

    ' WARNING: This method uses global const PRICE_EPSILON to compare prices
    ' using an epsilon equal to PRICE_EPSILON. This may lead to incorrect results
    ' when set of prices contains infinitely small interval so during pair-wise
    ' comparison, interval between one pair may be less, interval between other may
    ' equal, or interval between other pair may exeed PRICE_EPSILON.
#Region "Public Functions"
    ''' <summary>
    ''' Returns -1, 0 or 1: 10.005 against 10.0 gives 0, and 10.02 against 10.0 gives 1.
    ''' </summary>
    Public Function ComparePrices(ByVal fPrice1 As Single, ByVal fPrice2 As Single) As Integer
        Dim sError As String = String.Empty

        Try
            ComparePrices = CompareSingles(fPrice1, fPrice2, PRICE_EPSILON)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ' This one is weak one. If we compare sigle value to double value we
    ' must be sure that our single value is accurate enough. If we want to
    ' compare our single value with double with up to N significant decimals
    ' then our single value must have decimals up to 2 * N if the single
    ' value is less than 0, or 2 * N + 1 decimals if the single value is
    ' greater than 0.
    Public Function CompareDoubleToSingle(ByVal dDouble As Double,
     ByVal fSingle As Single, ByVal dPrecision As Double) As Integer
        ' The Single widens to Double exactly, so its binary error is part of the difference. For
        ' example, 0.1F becomes 0.100000001490116, so a precision below that error makes 0.1F and
        ' 0.1 compare as unequal.
        Dim sError As String = String.Empty

        Try
            CompareDoubleToSingle = CompareDoubles(dDouble, fSingle, dPrecision)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ' This one is weak one. If we compare sigle value to double value we
    ' must be sure that our single value is accurate enough. If we want to
    ' compare our single value with double with up to N significant decimals
    ' then our single value must have decimals up to 2 * N if the single
    ' value is less than 0, or 2 * N + 1 decimals if the single value is
    ' greater than 0.
    Public Function CompareSingleToDouble(ByVal fSingle As Single,
     ByVal dDouble As Double, ByVal dPrecision As Double) As Integer
        Dim sError As String = String.Empty

        Try
            CompareSingleToDouble = CompareDoubles(fSingle, dDouble, dPrecision)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' The precision is used as given. At zero or less no pair returns 0, and even identical values
    ''' return 1. A NaN on either side also returns 1, since both tests fail.
    ''' </summary>
    Public Function CompareSingles(ByVal fValue1 As Single, ByVal fValue2 As Single,
     ByVal fPrecission As Single) As Integer
        Dim sError As String = String.Empty

        Try
            Dim fDiff As Single

            fDiff = fValue1 - fValue2
            ' Strict less-than: a difference exactly equal to the precision is not treated as
            ' equal.
            If (Math.Abs(fDiff) < fPrecission) Then
                CompareSingles = 0
                Exit Function
            ElseIf (fDiff < 0) Then
                CompareSingles = -1
                Exit Function
            Else
                CompareSingles = 1
                Exit Function
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    Public Function CompareDoubles(ByVal dValue1 As Double, ByVal dValue2 As Double,
     ByVal dPrecision As Double) As Integer
        Dim sError As String = String.Empty

        Try
            Dim dDiff As Double

            If (dPrecision <= 0) Then
                dPrecision = DEFAULT_DOUBLE_PRECISION
            End If
            dDiff = dValue1 - dValue2
            If (Math.Abs(dDiff) < dPrecision) Then
                CompareDoubles = 0
                Exit Function
            ElseIf (dDiff < 0) Then
                CompareDoubles = -1
                Exit Function
            Else
                CompareDoubles = 1
                Exit Function
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Decimals to show for prices of record nRec. An nRec outside 0..NumRec-1 returns 2, and so
    ''' does every call on an empty series.
    ''' </summary>
    Public Function GetDPPricePrecission(ByVal oDP As VTBase80.CNSDPBase, ByVal nRec As Integer) As Integer
        Dim sError As String = String.Empty

        Try
            If (nRec < 0 Or nRec >= oDP.NumRec) Then
                GetDPPricePrecission = 2
                Exit Function
            End If

            Dim iDiff As Integer

            ' NumDecimals stops at 8, so this is never more than 8.
            iDiff = Math.Max(NumDecimals(oDP.Open(nRec)), Math.Max(NumDecimals(oDP.High(nRec)),
             Math.Max(NumDecimals(oDP.Low(nRec)), NumDecimals(oDP.Close(nRec)))))
            ' The floor comes from the last record's close, not record nRec's. For a last close of
            ' 1.5, a record needing 3 decimals still shows 4; at 50 it shows 3.
            Select Case oDP.Close(oDP.NumRec - 1)
                Case Is < 2
                    GetDPPricePrecission = Math.Max(4, iDiff)
                Case Is < 10
                    GetDPPricePrecission = Math.Max(3, iDiff)
                Case Else
                    GetDPPricePrecission = Math.Max(2, iDiff)
            End Select
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Turns a ratio into a percent change: 1.05 gives 5 and 0.9 gives -10.
    ''' </summary>
    Public Function MakePercent(ByVal fValue As Single) As Single
        Dim sError As String = String.Empty

        Try
            MakePercent = (fValue - 1) * 100.0F
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ' This is a percent comparing method. It compares changes presumed to be
    ' small and uses the epsilon PRICE_EPSILON.
    Public Function CompareSinglesPct(ByVal fValue1 As Single, ByVal fValue2 As Single,
     ByVal fMaxPct As Single) As Integer
        Dim sError As String = String.Empty

        Try
            Dim fDiffPct As Single

            ' The change is a fraction of fValue1, so fMaxPct is a fraction too: 0.05 means 5%.
            ' The PRICE_EPSILON tolerance widens that limit, so 0.05 accepts changes below 0.06.
            ' 100 to 105.5 gives 0, and 100 to 107 gives 1. A zero fValue1 raises no error: it
            ' gives 1, or -1 when fValue2 is negative.
            fDiffPct = (fValue2 - fValue1) / fValue1

            If (CompareSingles(Math.Abs(fDiffPct), fMaxPct, PRICE_EPSILON) <= 0) Then
                CompareSinglesPct = 0
                Exit Function
            ElseIf (fDiffPct < 0) Then
                CompareSinglesPct = -1
                Exit Function
            Else
                CompareSinglesPct = 1
                Exit Function
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Clamps val into min..max in place. If min exceeds max, val always ends as min, because the
    ''' lower check runs last.
    ''' </summary>
    Public Sub IntRangeCheck(ByRef val As Integer, ByVal min As Integer, ByVal max As Integer)
        Dim sError As String = String.Empty

        Try
            If val > max Then val = max
            If val < min Then val = min
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Any nBase of 1 or less, negatives included, returns 1. 170! is the largest finite result;
    ''' from 171 on the product becomes Infinity without an error.
    ''' </summary>
    Public Function Factorial(ByVal nBase As Integer) As Double
        Dim sError As String = String.Empty

        Try
            Dim dFactorial As Double
            Dim i As Integer

            dFactorial = 1
            For i = nBase To 2 Step -1
                dFactorial = dFactorial * i
            Next

            Factorial = dFactorial
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Only "True" or "False" in any letter case qualifies. "1", padded text and an empty string
    ''' return False.
    ''' </summary>
    Public Function IsBool(ByVal sData As String) As Boolean
        Dim sError As String = String.Empty

        Try
            IsBool = StrComp(Boolean.FalseString, sData, CompareMethod.Text) = 0 Or
             StrComp(Boolean.TrueString, sData, CompareMethod.Text) = 0
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ' Finds number of siginificant decimals in the passed value
    Public Function NumDecimals(ByVal fNumber As Double) As Integer
        ' Counts the decimal places by multiplying by 10 until no fraction remains: 1.25 gives 2
        ' and 3.0 gives 0.
        Dim sError As String = String.Empty
        Dim i As Integer

        Try
            ' The 8-step cap ends the loop for values with no finite binary form, such as 1/3,
            ' which returns 8.
            Do While (i < 8 And Math.Abs(CSng(fNumber) - Math.Floor(CSng(fNumber))) > 0.00000001)
                fNumber = fNumber * 10.0#
                i = i + 1
            Loop
            NumDecimals = i
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            Call LogError(ex, Err.Number, Err.Description,
             ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function
#End Region

End Module
