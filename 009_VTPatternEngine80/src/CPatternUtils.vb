' Static helpers that translate pattern data into engine terms. A bar length is bucketed into
' short, medium or long and checked against term flags, a signal sign is mapped onto the direction
' enum, and patterns are found in the shared gcolPatterns collection by UniqueID. Lookups compare
' IDs with StrComp in text mode, so case is ignored, and they stop at the first match in the
' collection's order. The name lookups fall back to the text Not found, while the index lookup
' returns -1.
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTBase80.enuPatternPower
Imports VTBase80.enuPatternDirection

Public Class CPatternUtils
    '-------------------------------------------------------
    ' Decides if the time span (nLength) occurs within a specified term.
    '-------------------------------------------------------
    Friend Shared Function WithinTerm(ByVal nLength As Integer, ByVal nTerm As CPatternPlotManager.enuPatternTerm) As Boolean
        ' Lengths up to 16 are short, 33 and above are long, and 17 to 32 are medium; zero or
        ' negative lengths count as short. Example: length 20 is medium, so the result is true
        ' only if nTerm has the medium bit, whatever other bits are set.
        If nLength <= 16 Then
            ' Kort
            WithinTerm = ((nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) = CPatternPlotManager.enuPatternTerm.enuPatternTermShort)
        ElseIf nLength >= 33 Then
            ' Lang
            WithinTerm = ((nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) = CPatternPlotManager.enuPatternTerm.enuPatternTermLong)
        Else
            ' Medium
            WithinTerm = ((nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) = CPatternPlotManager.enuPatternTerm.enuPatternTermMedium)
        End If
    End Function

    '-------------------------------------------------------
    ' Combines Buy/Sell enum into the VT Enum format
    '-------------------------------------------------------
    Friend Shared Function DetermineDirection(ByVal nPatternDirection As CPatternBase.enuSignalSign) As enuPatternDirection
        ' Any sign that is neither Bullish nor Bearish falls through to enuBoth.
        If nPatternDirection = CPatternBase.enuSignalSign.Bullish Then
            DetermineDirection = enuPatternDirection.enuLongCurrent
        ElseIf nPatternDirection = CPatternBase.enuSignalSign.Bearish Then
            DetermineDirection = enuPatternDirection.enuShortCurrent
        Else
            DetermineDirection = enuPatternDirection.enuBoth
        End If
    End Function

    '-------------------------------------------------------
    ' Finds the patterns index within the gcolPatterns collection
    ' with the given ID
    '-------------------------------------------------------
    Friend Shared Function PatternIndex(ByVal sPatternID As String) As Integer
        Dim nPattern As Integer
        Dim oPattern As CPatternBase
        Dim bFound As Boolean

        ' Find the pattern in the collection
        For nPattern = 0 To (gcolPatterns.Count - 1)
            ' GetByIndex reads by position in the sorted gcolPatterns, so the returned index only
            ' refers to that collection as it stands. This function has no Try block, so errors
            ' reach the caller.
            oPattern = CType(gcolPatterns.GetByIndex(nPattern), CPatternBase)
            bFound = (StrComp(oPattern.UniqueID, sPatternID, CompareMethod.Text) = 0)
            If bFound Then Exit For
        Next nPattern

        ' Exit For leaves nPattern at the matching position. When the loop runs out, including on
        ' an empty collection, bFound stays False and -1 is returned.
        If bFound Then
            PatternIndex = nPattern
        Else
            PatternIndex = -1
        End If
    End Function

    ''' <summary>
    ''' Returns the ShortName of the first pattern whose UniqueID matches, ignoring case. It returns
    ''' Not found if none matches, and Nothing if the filter logs an exception.
    ''' </summary>
    Public Shared Function PatternShortName(ByVal sPatternID As String) As String
        Dim sNative As String = String.Empty
        Try
            Dim oPattern As CPatternBase
            ' Find the pattern in the collection
            For Each oPattern In gcolPatterns.Values
                If StrComp(oPattern.UniqueID, sPatternID, CompareMethod.Text) = 0 Then
                    PatternShortName = oPattern.ShortName
                    Exit Function
                End If
            Next oPattern
            PatternShortName = "Not found"
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Same scan as PatternShortName, but it returns the full Name instead.
    ''' </summary>
    Public Shared Function PatternName(ByVal sPatternID As String) As String
        Dim sNative As String = String.Empty
        Try
            Dim oPattern As CPatternBase
            ' Find the pattern in the collection
            For Each oPattern In gcolPatterns.Values
                If StrComp(oPattern.UniqueID, sPatternID, CompareMethod.Text) = 0 Then
                    PatternName = oPattern.Name
                    Exit Function
                End If
            Next oPattern
            PatternName = "Not found"
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
            Exit Function
        End Try
    End Function
End Class
