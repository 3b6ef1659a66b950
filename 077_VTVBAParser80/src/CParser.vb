Imports System.Text

''' <summary>
''' Translates one OmniLanguage script into a VB.NET module for the script IDE to compile.
'''
''' A script is the body of a loop over the data pack's bars: its statements are VB.NET statements,
''' run once for each bar from the start to the end member, and "Return x" gives the script's value
''' on the current bar. The price series (Open, High, Low, Close, Volume) and the script language's
''' functions that give a series read as their value on the current bar, "Close[1]" as the value one
''' bar back; where a function's parameter takes a whole series, the series itself is passed. A
''' function whose arguments don't change from bar to bar is worked out once, before the loop.
'''
''' The generated module holds the declaration the IDE hands in, followed by:
'''   Dim NumRec As Integer = SymbolData.NumRec     (the bars of the data pack)
'''   Dim _Result(NumRec - 1) As T                   (or a single T for a scalar return type)
'''   For Bar As Integer = start To end ... Next Bar
'''   Return _Result
''' and colLineNumbers maps each generated line to the script line it came from.
''' </summary>
Public Class CParser

    ''' <summary>The compiled name of a script language name (a short name such as "SMA").</summary>
    Public Delegate Function DelegateTranslateFunctionName(ByVal sName As String) As String
    ''' <summary>
    ''' The parameter and return types of the form of sFuncName that takes nNumArgs arguments
    ''' (aoArgTypes holds the known argument types, Nothing for any); bFoundMethod tells whether the
    ''' name is a function at all.
    ''' </summary>
    Public Delegate Function DelegateGetArgType(ByVal sScriptPath As String, ByVal sFuncName As String, ByVal nNumArgs As Integer, ByVal bLinkToCustom As Boolean, ByRef aoArgTypes() As Type, ByRef oReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
    Public Delegate Function DelegateIsNETConstant(ByVal sToken As String, ByRef oType As Type) As Boolean
    Public Delegate Function DelegateIsKeyWord(ByVal sToken As String) As Boolean

    Private Const RESULT As String = "_Result"
    Private Const BAR As String = "Bar"
    Private Const NEXTBAR As String = "_NextBar"

    Private Enum enuTokenKind
        enuSpace
        enuIdentifier
        enuNumber
        enuString
        enuDate
        enuComment
        enuSymbol
    End Enum

    Private Class CToken
        Public nKind As enuTokenKind
        Public sText As String
        Public Sub New(ByVal nKind As enuTokenKind, ByVal sText As String)
            Me.nKind = nKind
            Me.sText = sText
        End Sub
    End Class

    ''' <summary>The price series a script reads by name, with the data pack's member that gives each.</summary>
    Private Shared ReadOnly mcolSeries As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"Open", "ArrOpen"}, {"High", "ArrHigh"}, {"Low", "ArrLow"}, {"Close", "ArrClose"}, {"Volume", "ArrVolume"}}

    ' The state of one parse
    Private msPath As String
    Private mbLinkToCustom As Boolean
    Private mbLinkToGEL As Boolean
    Private mbArrayResult As Boolean
    Private mnLine As Integer
    Private moStatus As CParseStatus
    Private mcolLocals As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private mcolParams As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private mcolSeriesUsed As New List(Of String)
    Private mcolHoisted As New List(Of KeyValuePair(Of String, Integer))
    Private mcolHoistNames As New Dictionary(Of String, String)
    Private mdelGetRealName As DelegateTranslateFunctionName
    Private mdelArgType As DelegateGetArgType
    Private mdelVBAArgType As DelegateGetArgType
    Private mdelIsNETKeyword As DelegateIsKeyWord

    ''' <summary>
    ''' Returns the generated module. Errors go to oParseStatus with the script's line numbers; the
    ''' module is returned all the same.
    ''' </summary>
    Public Shared Function Parse(ByVal sModuleName As String, ByVal sPath As String, ByVal sScript As String, ByVal sStartMember As String, ByVal sEndMember As String, ByVal bLinkToCustom As Boolean, ByVal sProcDeclaration As String, ByVal sScriptFunctionName As String, ByVal sParamID As String, ByVal sPlotFlag As String, ByVal bLinkToGEL As Boolean, ByVal oReturnType As Type, ByVal bPlot As Boolean, ByVal oParseStatus As CParseStatus, ByVal colLineNumbers As SortedList(Of Integer, Integer), ByVal delGetRealName As DelegateTranslateFunctionName, ByVal delArgType As DelegateGetArgType, ByVal delVBAArgType As DelegateGetArgType, ByVal delIsNETConstant As DelegateIsNETConstant, ByVal delIsNETKeyword As DelegateIsKeyWord, ByVal delIsOmniLanguageKeyword As DelegateIsKeyWord) As String
        Dim oParser As New CParser
        With oParser
            .msPath = sPath
            .mbLinkToCustom = bLinkToCustom
            .mbLinkToGEL = bLinkToGEL
            .mbArrayResult = oReturnType.IsArray
            .moStatus = oParseStatus
            .mdelGetRealName = delGetRealName
            .mdelArgType = delArgType
            .mdelVBAArgType = delVBAArgType
            .mdelIsNETKeyword = delIsNETKeyword
            If sParamID.Length > 0 Then .mcolParams.Add(sParamID)
            If sPlotFlag.Length > 0 Then .mcolParams.Add(sPlotFlag)
            For Each oMatch As RegularExpressions.Match In Regex.Matches(sProcDeclaration, "\bByVal\s+(?:ParamArray\s+)?(\w+)", RegexOptions.IgnoreCase)
                .mcolParams.Add(oMatch.Groups(1).Value)
            Next
            .mcolParams.Add("NumRec")
            Return .Translate(sModuleName, sScript, sStartMember, sEndMember, sProcDeclaration, oReturnType, colLineNumbers)
        End With
    End Function

    Private Function Translate(ByVal sModuleName As String, ByVal sScript As String, ByVal sStartMember As String, ByVal sEndMember As String, ByVal sProcDeclaration As String, ByVal oReturnType As Type, ByVal colLineNumbers As SortedList(Of Integer, Integer)) As String
        Dim asLines() As String = sScript.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ChrW(10))
        Dim colBody As New List(Of KeyValuePair(Of String, Integer))
        Dim nLine As Integer = 0

        ' The script's own variables, which keep a function that reads them inside the loop.
        For Each sLine As String In asLines
            For Each oMatch As RegularExpressions.Match In Regex.Matches(sLine, "^\s*(?:Dim|Static|For(?:\s+Each)?)\s+(\w+)|,\s*(\w+)\s+As\b", RegexOptions.IgnoreCase)
                If oMatch.Groups(1).Success Then mcolLocals.Add(oMatch.Groups(1).Value)
                If oMatch.Groups(2).Success AndAlso Regex.IsMatch(sLine, "^\s*Dim\b", RegexOptions.IgnoreCase) Then mcolLocals.Add(oMatch.Groups(2).Value)
            Next
        Next
        mcolLocals.Add(BAR)

        Do While nLine < asLines.Length
            Dim sLogical As String = asLines(nLine)
            mnLine = nLine + 1
            ' A line ending in " _" goes on on the next line.
            Do While Regex.IsMatch(sLogical, "\s_\s*$") AndAlso nLine + 1 < asLines.Length
                nLine += 1
                sLogical = Regex.Replace(sLogical, "_\s*$", "") & " " & asLines(nLine).Trim
            Loop
            colBody.Add(New KeyValuePair(Of String, Integer)(TranslateLine(sLogical), mnLine))
            nLine += 1
        Loop

        '  Lay out the module
        Dim colOut As New List(Of KeyValuePair(Of String, Integer))
        Dim sElement As String = If(mbArrayResult, oReturnType.GetElementType, oReturnType).FullName
        colOut.Add(New KeyValuePair(Of String, Integer)("Option Strict Off", 1))
        colOut.Add(New KeyValuePair(Of String, Integer)("Public Module " & sModuleName, 1))
        ' A module's functions can't be declared Overloads; the forms of a name overload all the same.
        colOut.Add(New KeyValuePair(Of String, Integer)(Regex.Replace(sProcDeclaration, "\bOverloads\s+", "", RegexOptions.IgnoreCase), 1))
        colOut.Add(New KeyValuePair(Of String, Integer)("Dim NumRec As Integer = SymbolData.NumRec", 1))
        If mbArrayResult Then
            colOut.Add(New KeyValuePair(Of String, Integer)("Dim " & RESULT & "(NumRec - 1) As " & sElement, 1))
        Else
            colOut.Add(New KeyValuePair(Of String, Integer)("Dim " & RESULT & " As " & sElement, 1))
        End If
        For Each sSeries As String In mcolSeriesUsed
            colOut.Add(New KeyValuePair(Of String, Integer)("Dim _" & sSeries & "() As Single = SymbolData." & mcolSeries(sSeries) & "()", 1))
        Next
        colOut.AddRange(mcolHoisted)
        colOut.Add(New KeyValuePair(Of String, Integer)("For " & BAR & " As Integer = Math.Max(0, " & sStartMember & ") To Math.Min(NumRec - 1, " & sEndMember & ")", 1))
        colOut.AddRange(colBody)
        colOut.Add(New KeyValuePair(Of String, Integer)(NEXTBAR & ":", asLines.Length))
        colOut.Add(New KeyValuePair(Of String, Integer)("Next " & BAR, asLines.Length))
        colOut.Add(New KeyValuePair(Of String, Integer)("Return " & RESULT, asLines.Length))
        colOut.Add(New KeyValuePair(Of String, Integer)("End Function", asLines.Length))
        ' A series read before the first bar or after the last reads as nothing (0).
        colOut.Add(New KeyValuePair(Of String, Integer)("Private Function _Val(Of T)(ByVal aSeries() As T, ByVal nRec As Integer) As T", asLines.Length))
        colOut.Add(New KeyValuePair(Of String, Integer)("If aSeries Is Nothing OrElse nRec < 0 OrElse nRec >= aSeries.Length Then Return Nothing", asLines.Length))
        colOut.Add(New KeyValuePair(Of String, Integer)("Return aSeries(nRec)", asLines.Length))
        colOut.Add(New KeyValuePair(Of String, Integer)("End Function", asLines.Length))
        colOut.Add(New KeyValuePair(Of String, Integer)("End Module", asLines.Length))

        Dim sbCode As New StringBuilder
        For nOut As Integer = 0 To colOut.Count - 1
            sbCode.Append(colOut(nOut).Key).Append(vbCrLf)
            colLineNumbers(nOut + 1) = colOut(nOut).Value
        Next
        Return sbCode.ToString
    End Function

    ''' <summary>
    ''' One logical line of the script. Directives (#Indicator, #Param ...) stay as comments.
    ''' </summary>
    Private Function TranslateLine(ByVal sLine As String) As String
        If Regex.IsMatch(sLine, "^\s*'?\s*#") Then Return "'" & sLine

        Dim colTokens As List(Of CToken) = Tokenize(sLine)
        If colTokens Is Nothing Then Return "'" & sLine
        Dim nEnd As Integer = colTokens.Count
        Dim sComment As String = ""
        If nEnd > 0 AndAlso colTokens(nEnd - 1).nKind = enuTokenKind.enuComment Then
            sComment = colTokens(nEnd - 1).sText
            nEnd -= 1
        End If
        If Not CheckBrackets(colTokens, 0, nEnd) Then Return "'" & sLine

        Dim sb As New StringBuilder
        Dim i As Integer = 0
        Dim bStatementStart As Boolean = True
        Do While i < nEnd
            ' Spaces before a Return
            Do While bStatementStart AndAlso i < nEnd AndAlso colTokens(i).nKind = enuTokenKind.enuSpace
                sb.Append(colTokens(i).sText)
                i += 1
            Loop
            If i = nEnd Then Exit Do
            Dim oToken As CToken = colTokens(i)
            If bStatementStart AndAlso oToken.nKind = enuTokenKind.enuIdentifier AndAlso String.Equals(oToken.sText, "Return", StringComparison.OrdinalIgnoreCase) Then
                ' The value runs to the end of the statement (":" or the Else of a one-line If).
                Dim nValueEnd As Integer = i + 1
                Dim nDepth As Integer = 0
                Do While nValueEnd < nEnd
                    Dim sText As String = colTokens(nValueEnd).sText
                    If sText = "(" OrElse sText = "[" Then nDepth += 1
                    If sText = ")" OrElse sText = "]" Then nDepth -= 1
                    If nDepth = 0 AndAlso (sText = ":" OrElse String.Equals(sText, "Else", StringComparison.OrdinalIgnoreCase)) Then Exit Do
                    nValueEnd += 1
                Loop
                Dim sValue As String = TranslateRange(colTokens, i + 1, nValueEnd, False).Trim
                If sValue.Length = 0 Then
                    moStatus.AddError(mnLine, "Return needs a value.")
                Else
                    sb.Append(If(mbArrayResult, RESULT & "(" & BAR & ")", RESULT)).Append(" = (").Append(sValue).Append(") : GoTo ").Append(NEXTBAR).Append(" ")
                End If
                i = nValueEnd
                bStatementStart = False
                Continue Do
            End If

            ' Translate up to the next place a statement can start.
            Dim nNext As Integer = i
            Do While nNext < nEnd
                Dim sText As String = colTokens(nNext).sText
                nNext += 1
                If sText = ":" OrElse String.Equals(sText, "Then", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(sText, "Else", StringComparison.OrdinalIgnoreCase) Then Exit Do
            Loop
            sb.Append(TranslateRange(colTokens, i, nNext, False))
            i = nNext
            bStatementStart = True
        Loop
        Return sb.ToString & sComment
    End Function

    ''' <summary>
    ''' Translates colTokens(nFrom) to colTokens(nTo - 1). bArray tells that the place takes a whole
    ''' series, not its value on the current bar.
    ''' </summary>
    Private Function TranslateRange(ByVal colTokens As List(Of CToken), ByVal nFrom As Integer, ByVal nTo As Integer, ByVal bArray As Boolean) As String
        Dim sb As New StringBuilder
        Dim i As Integer = nFrom
        Do While i < nTo
            Dim oToken As CToken = colTokens(i)
            If oToken.nKind <> enuTokenKind.enuIdentifier OrElse IsMemberName(colTokens, i, nFrom) OrElse NextText(colTokens, i + 1, nTo) = "." Then
                If oToken.sText = "[" Then
                    moStatus.AddError(mnLine, "'[' can only follow a series.")
                End If
                sb.Append(oToken.sText)
                i += 1
                Continue Do
            End If

            Dim sName As String = oToken.sText
            If mcolLocals.Contains(sName) OrElse mcolParams.Contains(sName) OrElse mdelIsNETKeyword(sName) Then
                sb.Append(sName)
                i += 1
            ElseIf mcolSeries.ContainsKey(sName) Then
                Dim sSeries As String = mcolSeries.Keys.First(Function(s) String.Equals(s, sName, StringComparison.OrdinalIgnoreCase))
                If Not mcolSeriesUsed.Contains(sSeries) Then mcolSeriesUsed.Add(sSeries)
                i += 1
                sb.Append(SeriesAt("_" & sSeries, colTokens, i, nTo, bArray))
            Else
                sb.Append(TranslateCall(sName, colTokens, i, nTo, bArray))
            End If
        Loop
        Return sb.ToString
    End Function

    ''' <summary>
    ''' A script language function or another script called by name (i at the name on entry, after
    ''' the call on return); any other name is left as it is.
    ''' </summary>
    Private Function TranslateCall(ByVal sName As String, ByVal colTokens As List(Of CToken), ByRef i As Integer, ByVal nTo As Integer, ByVal bArray As Boolean) As String
        Dim nOpen As Integer = NextIndex(colTokens, i + 1, nTo)
        Dim bParens As Boolean = nOpen < nTo AndAlso colTokens(nOpen).sText = "("
        Dim colArgs As New List(Of KeyValuePair(Of Integer, Integer))
        Dim nClose As Integer = i + 1
        If bParens Then
            nClose = MatchingClose(colTokens, nOpen, nTo)
            Dim nArgStart As Integer = nOpen + 1
            Dim nDepth As Integer = 0
            For k As Integer = nOpen + 1 To nClose
                Dim sText As String = colTokens(k).sText
                If k = nClose OrElse (nDepth = 0 AndAlso sText = ",") Then
                    colArgs.Add(New KeyValuePair(Of Integer, Integer)(nArgStart, k))
                    nArgStart = k + 1
                ElseIf sText = "(" OrElse sText = "[" Then
                    nDepth += 1
                ElseIf sText = ")" OrElse sText = "]" Then
                    nDepth -= 1
                End If
            Next
            If colArgs.Count = 1 AndAlso colArgs(0).Key = colArgs(0).Value OrElse (colArgs.Count = 1 AndAlso String.Concat(colTokens.GetRange(colArgs(0).Key, colArgs(0).Value - colArgs(0).Key).Select(Function(t) t.sText)).Trim.Length = 0) Then colArgs.Clear()
            nClose += 1
        End If

        Dim sReal As String = mdelGetRealName(sName)
        Dim aoArgTypes(colArgs.Count - 1) As Type
        Dim oReturnType As Type = Nothing
        Dim bFound As Boolean
        Dim bMatch As Boolean = mdelArgType(msPath, sReal, colArgs.Count, mbLinkToCustom, aoArgTypes, oReturnType, bFound)
        If Not bMatch AndAlso Not bFound AndAlso mbLinkToGEL Then
            ReDim aoArgTypes(colArgs.Count - 1)
            sReal = sName
            bMatch = mdelVBAArgType(msPath, sName, colArgs.Count, mbLinkToCustom, aoArgTypes, oReturnType, bFound)
        End If
        If Not bMatch Then
            If bFound Then moStatus.AddError(mnLine, "'" & sName & "' has no form that takes " & colArgs.Count & " argument(s).")
            ' Not a function of the language: left to the compiler.
            i += 1
            Return sName
        End If

        Dim bConstant As Boolean = True
        Dim asArgs As New List(Of String)
        For k As Integer = 0 To colArgs.Count - 1
            Dim bArgArray As Boolean = aoArgTypes IsNot Nothing AndAlso k < aoArgTypes.Length AndAlso aoArgTypes(k) IsNot Nothing AndAlso aoArgTypes(k).IsArray
            asArgs.Add(TranslateRange(colTokens, colArgs(k).Key, colArgs(k).Value, bArgArray).Trim)
            For n As Integer = colArgs(k).Key To colArgs(k).Value - 1
                If colTokens(n).nKind = enuTokenKind.enuIdentifier AndAlso mcolLocals.Contains(colTokens(n).sText) AndAlso Not IsMemberName(colTokens, n, colArgs(k).Key) Then bConstant = False
            Next
        Next
        Dim sCall As String = sReal & If(bParens, "(" & String.Join(", ", asArgs) & ")", "")
        i = If(bParens, nClose, i + 1)

        If oReturnType Is Nothing OrElse Not oReturnType.IsArray OrElse bArray Then Return sCall
        ' A series function whose arguments stay the same on every bar is worked out once.
        If bConstant Then
            Dim sHoist As String = Nothing
            If Not mcolHoistNames.TryGetValue(sCall, sHoist) Then
                sHoist = "_h" & (mcolHoistNames.Count + 1)
                mcolHoistNames.Add(sCall, sHoist)
                mcolHoisted.Add(New KeyValuePair(Of String, Integer)("Dim " & sHoist & "() As " & oReturnType.GetElementType.FullName & " = " & sCall, mnLine))
            End If
            sCall = sHoist
        End If
        Return SeriesAt(sCall, colTokens, i, nTo, False)
    End Function

    ''' <summary>
    ''' The series sSeries on the current bar, or on an earlier one where "[n]" follows (i after the
    ''' offset on return); the whole series where bArray.
    ''' </summary>
    Private Function SeriesAt(ByVal sSeries As String, ByVal colTokens As List(Of CToken), ByRef i As Integer, ByVal nTo As Integer, ByVal bArray As Boolean) As String
        Dim sOffset As String = ""
        Dim nOpen As Integer = NextIndex(colTokens, i, nTo)
        If nOpen < nTo AndAlso colTokens(nOpen).sText = "[" Then
            Dim nClose As Integer = MatchingClose(colTokens, nOpen, nTo)
            sOffset = TranslateRange(colTokens, nOpen + 1, nClose, False).Trim
            If sOffset.Length = 0 Then moStatus.AddError(mnLine, "'[]' needs the number of bars back.")
            i = nClose + 1
        End If
        If bArray Then
            If sOffset.Length > 0 Then moStatus.AddError(mnLine, "A series with '[n]' can't stand where a whole series is expected.")
            Return sSeries
        End If
        Return "_Val(" & sSeries & ", " & BAR & If(sOffset.Length > 0, " - (" & sOffset & ")", "") & ")"
    End Function

#Region " Tokens "

    Private Function Tokenize(ByVal sLine As String) As List(Of CToken)
        Dim colTokens As New List(Of CToken)
        Dim i As Integer = 0
        Do While i < sLine.Length
            Dim c As Char = sLine(i)
            Dim nStart As Integer = i
            If Char.IsWhiteSpace(c) Then
                Do While i < sLine.Length AndAlso Char.IsWhiteSpace(sLine(i))
                    i += 1
                Loop
                colTokens.Add(New CToken(enuTokenKind.enuSpace, sLine.Substring(nStart, i - nStart)))
            ElseIf c = "'"c OrElse (Regex.IsMatch(sLine.Substring(i), "^REM\b", RegexOptions.IgnoreCase) AndAlso (i = 0 OrElse Not Char.IsLetterOrDigit(sLine(i - 1)))) Then
                colTokens.Add(New CToken(enuTokenKind.enuComment, sLine.Substring(i)))
                i = sLine.Length
            ElseIf c = """"c Then
                i += 1
                Do
                    If i >= sLine.Length Then
                        moStatus.AddError(mnLine, "The string has no closing quote.")
                        Return Nothing
                    End If
                    If sLine(i) = """"c Then
                        If i + 1 < sLine.Length AndAlso sLine(i + 1) = """"c Then
                            i += 2
                        Else
                            i += 1
                            Exit Do
                        End If
                    Else
                        i += 1
                    End If
                Loop
                ' A character literal ("x"c)
                If i < sLine.Length AndAlso (sLine(i) = "c"c OrElse sLine(i) = "C"c) AndAlso (i + 1 >= sLine.Length OrElse Not Char.IsLetterOrDigit(sLine(i + 1))) Then i += 1
                colTokens.Add(New CToken(enuTokenKind.enuString, sLine.Substring(nStart, i - nStart)))
            ElseIf c = "#"c AndAlso sLine.IndexOf("#"c, i + 1) > i Then
                i = sLine.IndexOf("#"c, i + 1) + 1
                colTokens.Add(New CToken(enuTokenKind.enuDate, sLine.Substring(nStart, i - nStart)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                Do While i < sLine.Length AndAlso (Char.IsLetterOrDigit(sLine(i)) OrElse sLine(i) = "_"c)
                    i += 1
                Loop
                ' A type character (x$, n%, f!)
                If i < sLine.Length AndAlso "%&@!#$".IndexOf(sLine(i)) >= 0 AndAlso (i + 1 >= sLine.Length OrElse Not Char.IsLetterOrDigit(sLine(i + 1))) Then i += 1
                colTokens.Add(New CToken(enuTokenKind.enuIdentifier, sLine.Substring(nStart, i - nStart)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < sLine.Length AndAlso Char.IsDigit(sLine(i + 1))) Then
                Do While i < sLine.Length AndAlso (Char.IsLetterOrDigit(sLine(i)) OrElse sLine(i) = "."c OrElse ((sLine(i) = "+"c OrElse sLine(i) = "-"c) AndAlso (sLine(i - 1) = "E"c OrElse sLine(i - 1) = "e"c)) OrElse "!#%@&".IndexOf(sLine(i)) >= 0)
                    i += 1
                Loop
                colTokens.Add(New CToken(enuTokenKind.enuNumber, sLine.Substring(nStart, i - nStart)))
            Else
                i += 1
                colTokens.Add(New CToken(enuTokenKind.enuSymbol, c.ToString))
            End If
        Loop
        Return colTokens
    End Function

    Private Function CheckBrackets(ByVal colTokens As List(Of CToken), ByVal nFrom As Integer, ByVal nTo As Integer) As Boolean
        Dim colOpen As New Stack(Of String)
        For i As Integer = nFrom To nTo - 1
            Select Case colTokens(i).sText
                Case "(", "["
                    colOpen.Push(colTokens(i).sText)
                Case ")", "]"
                    Dim sOpen As String = If(colTokens(i).sText = ")", "(", "[")
                    If colOpen.Count = 0 OrElse colOpen.Pop <> sOpen Then
                        moStatus.AddError(mnLine, "'" & colTokens(i).sText & "' has no matching '" & sOpen & "'.")
                        Return False
                    End If
            End Select
        Next
        If colOpen.Count > 0 Then
            moStatus.AddError(mnLine, "'" & If(colOpen.Peek = "(", ")", "]") & "' expected.")
            Return False
        End If
        Return True
    End Function

    Private Shared Function MatchingClose(ByVal colTokens As List(Of CToken), ByVal nOpen As Integer, ByVal nTo As Integer) As Integer
        Dim nDepth As Integer = 0
        For i As Integer = nOpen To nTo - 1
            Select Case colTokens(i).sText
                Case "(", "["
                    nDepth += 1
                Case ")", "]"
                    nDepth -= 1
                    If nDepth = 0 Then Return i
            End Select
        Next
        Return nTo - 1
    End Function

    ''' <summary>The first token at or after i that isn't a space (nTo if none).</summary>
    Private Shared Function NextIndex(ByVal colTokens As List(Of CToken), ByVal i As Integer, ByVal nTo As Integer) As Integer
        Do While i < nTo AndAlso colTokens(i).nKind = enuTokenKind.enuSpace
            i += 1
        Loop
        Return i
    End Function

    Private Shared Function NextText(ByVal colTokens As List(Of CToken), ByVal i As Integer, ByVal nTo As Integer) As String
        i = NextIndex(colTokens, i, nTo)
        Return If(i < nTo, colTokens(i).sText, "")
    End Function

    ''' <summary>True for a name after a dot (a member: Math.Max, Signal.EntryRecord).</summary>
    Private Shared Function IsMemberName(ByVal colTokens As List(Of CToken), ByVal i As Integer, ByVal nFrom As Integer) As Boolean
        i -= 1
        Do While i >= nFrom AndAlso colTokens(i).nKind = enuTokenKind.enuSpace
            i -= 1
        Loop
        Return i >= nFrom AndAlso colTokens(i).sText = "."
    End Function

#End Region

End Class
