' Stand-in for Microsoft.VisualBasic.Compatibility (VB6 support), which can't be had here (Mono does
' not ship it). Called members only.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ''' <summary>
        ''' A copy of the array, with its own elements; Nothing gives Nothing.
        ''' </summary>
        Public Function CopyArray(ByVal SourceArray As Array) As Array
            If SourceArray Is Nothing Then Return Nothing
            Return CType(SourceArray.Clone(), Array)
        End Function

    End Module

End Namespace
