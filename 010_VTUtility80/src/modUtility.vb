''' <summary>
''' General helpers that the parts call as VTUtility80.modUtility.
''' </summary>
Public Module modUtility

    ''' <summary>
    ''' True while the program runs with its debug output (CGDIPlus shows its render time then).
    ''' </summary>
    Public gbDebug As Boolean

    ''' <summary>
    ''' A typed IIf: tTrue when bCondition holds, else tFalse (both are evaluated, as with IIf).
    ''' </summary>
    Public Function TIIf(Of T)(ByVal bCondition As Boolean, ByVal tTrue As T, ByVal tFalse As T) As T
        If bCondition Then
            Return tTrue
        End If
        Return tFalse
    End Function

End Module
