' Orders pattern results for sorting: earlier end date first, then lower strength, then earlier
' start date.
Option Explicit On
Option Strict Off
Imports VTBase80.CPatternBase
Imports VTBase80

Friend Class CResultsComparer
    Implements System.Collections.IComparer
    Public Function Compare(ByVal oX As Object, ByVal oY As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim tX As TypePatternResult
        Dim tY As TypePatternResult
        Dim nComp As Integer

        ' If either argument is not a TypePatternResult, the body is skipped and the function
        ' returns its default 0, so the pair ranks as equal.
        If TypeOf oX Is TypePatternResult AndAlso TypeOf oY Is TypePatternResult Then

            tX = CType(oX, TypePatternResult)
            tY = CType(oY, TypePatternResult)

            nComp = Date.Compare(tX.dEndDate, tY.dEndDate)
            If nComp <> 0 Then
                Compare = nComp
                Exit Function
            End If

            nComp = tX.nStrength.CompareTo(tY.nStrength)
            If nComp <> 0 Then
                Compare = nComp
                Exit Function
            End If

            nComp = Date.Compare(tX.dStartDate, tY.dStartDate)
            Compare = nComp

        End If
    End Function
End Class
