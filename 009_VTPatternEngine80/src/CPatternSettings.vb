' Holds one pattern's plot configuration: on/off state, term flags, filter display, the plot
' template with its plottable, optional custom strength thresholds per power, and a
' case-insensitive list of per-sub-pattern settings. CompareTo ranks two such objects field by
' field, returns at the first difference and recurses into the sub-pattern settings. Clone builds
' a copy that can be edited on its own, and Pattern casts the template's plottable back to
' CPatternBase. All three members log any exception that FilterNativeException accepts and then
' return the type's default value instead of rethrowing.
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTPatternEngine80.CPatternPlotManager

Public Class CPatternSettings
    Implements IComparable, ICloneable

    ' ---------------------------------------------------------------------------------
    Friend bEnabled As Boolean
    ''' <summary>
    ''' Bit flags: CPatternUtils.WithinTerm tests the short, medium and long bits separately, so
    ''' several terms can be on at once.
    ''' </summary>
    Friend nPatternTerm As enuPatternTerm
    Friend bDisplayInFL As Boolean
    Friend bCPRM3 As Boolean
    Friend oPlotInfo As VTUtility80.CPlotTemplate
    Friend bCustomStrength As Boolean

    ' Custom strength settings
    Friend anMinHits() As Integer
    Friend anMinHitsAuto() As Integer

    ''' <summary>
    ''' Whenever bCustomStrength is set, CompareTo reads anMinHits and afMinProfit at each power
    ''' value minus one for powers 1 to 5, so both arrays must be sized for that on both objects.
    ''' </summary>
    Friend afMinProfit() As Single
    Friend afMinProfitAuto() As Single

    ''' <summary>
    ''' CompareTo never reads this list, and Clone copies it by reference, so a clone shares it with
    ''' its source.
    ''' </summary>
    Friend colStrength As SortedList

    ' From CSubPatternSettings()
    Public colSubPatterns As New SortedList(Of String, CSubPatternSettings)(StringComparer.CurrentCultureIgnoreCase)

    ' ---------------------------------------------------------------------------------
    '
    ' Compares these pattern settings with another settings object
    ' ---------------------------------------------------------------------------------
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements System.IComparable.CompareTo
        ' Passed to FilterNativeException and appended to the logged stack trace under the native
        ' exception heading.
        Dim sComp As String = String.Empty

        Try

            ' Nothing ranks below any instance, so comparing against Nothing returns 1.
            If oObject Is Nothing Then
                CompareTo = 1
                Exit Function
            End If
            ' The ArgumentException goes through the catch filter below; if the filter logs it,
            ' the function returns its default 0.
            If Not TypeOf oObject Is CPatternSettings Then Throw New ArgumentException("Invalid object type (!=TypePatternPlotSettings).", oObject.ToString)

            Dim oSetOther As CPatternSettings, nTestLength As enuPatternPower
            Dim nComp As Integer, oSubLeft As CSubPatternSettings

            oSetOther = CType(oObject, CPatternSettings)

            ' Enabled
            nComp = bEnabled.CompareTo(oSetOther.bEnabled)
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' Pattern Term
            nComp = nPatternTerm.CompareTo(oSetOther.nPatternTerm)
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' Fltr Dis
            nComp = bDisplayInFL.CompareTo(oSetOther.bDisplayInFL)
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' Pattern
            ' Area
            nComp = oPlotInfo.PlotArea.CompareTo(oSetOther.oPlotInfo.PlotArea)
            ' The template comparisons dereference oPlotInfo on both sides, so a Nothing template
            ' raises NullReferenceException into the catch.
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' Data Type
            nComp = oPlotInfo.Type.CompareTo(oSetOther.oPlotInfo.Type)
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' Pattern
            nComp = oPlotInfo.Plottable.CompareTo(oSetOther.oPlotInfo.Plottable)
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' ProgID
            nComp = oPlotInfo.ProgID.CompareTo(oSetOther.oPlotInfo.ProgID)
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' Custom Strength
            nComp = bCustomStrength.CompareTo(oSetOther.bCustomStrength)
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If


            ' Thresholds only matter when custom strength is on; both sides have the same flag
            ' here, because unequal flags have already returned.
            If bCustomStrength Then
                For nTestLength = enuPatternPower.enuPatternPower1 To enuPatternPower.enuPatternPower5

                    ' For each power the hits are compared before the profit, so a hits difference
                    ' at a lower power decides before any profit difference at a higher one.
                    nComp = anMinHits(nTestLength - 1).CompareTo(oSetOther.anMinHits(nTestLength - 1))
                    If nComp <> 0 Then
                        CompareTo = nComp
                        Exit Function
                    End If

                    nComp = afMinProfit(nTestLength - 1).CompareTo(oSetOther.afMinProfit(nTestLength - 1))
                    If nComp <> 0 Then
                        CompareTo = nComp
                        Exit Function
                    End If
                Next
            End If


            ' Sub Pattern settings 
            ' Al belangrijk dat wij dezelfde sub-pattern(plottables) hebben
            ' Eerst lengte aanpassen (Count)
            Dim nCount As Integer = colSubPatterns.Count
            ' Comparing counts first means that equal counts, plus every left code being found on
            ' the right, imply the same set of codes.
            nComp = nCount.CompareTo(oSetOther.colSubPatterns.Count)
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' Dan content aanpassen
            For Each oSubLeft In colSubPatterns.Values
                ' The lookup uses the other list's current-culture, case-insensitive comparer. A
                ' code missing on the right returns 1 whichever object is called. Values come back
                ' in key order, so the first differing sub-pattern in that order decides.
                If Not oSetOther.colSubPatterns.ContainsKey(oSubLeft.PatternCode) Then
                    CompareTo = 1
                    Exit Function
                Else
                    nComp = oSubLeft.CompareTo(oSetOther.colSubPatterns.Item(oSubLeft.PatternCode))
                    If nComp <> 0 Then
                        CompareTo = nComp
                        Exit Function
                    End If
                End If
            Next

            ' Zero is returned only when every compared field and every sub-pattern matches.
            CompareTo = 0

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sComp)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sComp, False)
            Exit Function
        End Try
    End Function

    ' ---------------------------------------------------------------------------------
    '
    ' Creates a copy of these settings, including the sub pattern settings
    ' ---------------------------------------------------------------------------------
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim sNative As String = String.Empty
        Dim oClone As CPatternSettings
        Dim oSubSettings As CSubPatternSettings

        Try
            ' Maak een kopie van mijzelf.
            oClone = CType(MyBase.MemberwiseClone, CPatternSettings)

            ' The strength arrays and the plot template get copies of their own, so editing the
            ' clone leaves these settings as they are. The plottable itself stays shared.
            oClone.anMinHits = CType(anMinHits.Clone, Integer())
            ' All four arrays must exist here; a Nothing array raises NullReferenceException, and
            ' Clone returns Nothing if the filter logs it.
            oClone.anMinHitsAuto = CType(anMinHitsAuto.Clone, Integer())
            oClone.afMinProfit = CType(afMinProfit.Clone, Single())
            oClone.afMinProfitAuto = CType(afMinProfitAuto.Clone, Single())
            ' The fresh template is built from the source's type and then given its ProgID,
            ' plottable and area, so the copy matches on every template field that CompareTo
            ' reads.
            oClone.oPlotInfo = New VTUtility80.CPlotTemplate(oPlotInfo.Type)
            oClone.oPlotInfo.ProgID = oPlotInfo.ProgID
            oClone.oPlotInfo.Plottable = oPlotInfo.Plottable
            oClone.oPlotInfo.PlotArea = oPlotInfo.PlotArea

            ' Clone subitems
            oClone.colSubPatterns = New SortedList(Of String, CSubPatternSettings)(StringComparer.CurrentCultureIgnoreCase)

            ' Each sub-setting is cloned and keyed again by its PatternCode. The indexer
            ' overwrites, so codes that are equal under the case-insensitive comparer leave only
            ' the last one.
            For Each oSubSettings In colSubPatterns.Values
                oClone.colSubPatterns(oSubSettings.PatternCode) = CType(oSubSettings.Clone, CSubPatternSettings)
            Next

            Clone = oClone

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' CType throws InvalidCastException when the plottable is not a CPatternBase, and the property
    ''' then returns Nothing if the filter logs it. A Nothing plottable simply yields Nothing.
    ''' </summary>
    Public ReadOnly Property Pattern() As CPatternBase
        Get
            Dim sNative As String = String.Empty
            Try
                Pattern = CType(oPlotInfo.Plottable, CPatternBase)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNative)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
                Exit Property
            End Try
        End Get
    End Property
End Class
