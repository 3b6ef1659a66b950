Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' The OmniData store on disk. Under the data root each country has, per symbol type (its list
''' name, e.g. "Stocks"):
'''   &lt;List&gt;.osd               the symbols database (tables Symbols, ..., INI table Settings)
'''   &lt;List&gt;\History\*.hst     one history file per symbol: "OTH1", the price type, then bars
'''   &lt;List&gt;\Data\*.txt        the daily data files the distribution server sends: Q (quotes),
'''                          C (corrections), S (splits), D (dividends) followed by yyyyMMdd,
'''                          one "symbol,exchange,values..." line per symbol
''' The update store (goDBUpdates) has the same layout under the root's Updates folder.
''' </summary>
Public Module modNSDataStorage

    Public Enum enuFileType
        enuHistory = 0
        enuQuote = 1
        enuCorrections = 2
        enuSplits = 3
        enuDividends = 4
    End Enum

    Public Enum enuOmniScanStatus
        enuOK = 0
        enuNotInstalled
        enuJustInstalled
        enuNotEntitled
    End Enum

    ''' <summary>
    ''' What a bar of a type holds: prices, or the optionables' modeled statistics (V2 adds the
    ''' volume and open-interest sums).
    ''' </summary>
    Public Enum enuPriceType
        enuOHLCV = 0
        enuOptionableStats = 1
        enuOptionableStatsV2 = 2
    End Enum

    Friend Const HISTORY_FILE_MAGIC As String = "OTH1"
    Friend Const HISTORY_EXTENSION As String = ".hst"
    Friend Const DATA_EXTENSION As String = ".txt"

    ''' <summary>The list (folder and database) name of a symbol type.</summary>
    Public Function SymbolTypeToList(ByVal nSymbolType As enuSymbolType) As String
        Return SymbolTypeToListEx(nSymbolType)
    End Function

    ''' <summary>
    ''' The name the settings keys and install packages use for a symbol type: Stocks, Funds,
    ''' Futures, Indexes, Optionables, OptionablesV2.
    ''' </summary>
    Public Function SymbolTypeToListEx(ByVal nSymbolType As enuSymbolType) As String
        Select Case nSymbolType
            Case enuSymbolType.enuSymbolTypeStock : Return "Stocks"
            Case enuSymbolType.enuSymbolTypeFund : Return "Funds"
            Case enuSymbolType.enuSymbolTypeFuture : Return "Futures"
            Case enuSymbolType.enuSymbolTypeIndex : Return "Indexes"
            Case enuSymbolType.enuSymbolTypeGroup : Return "Groups"
            Case enuSymbolType.enuSymbolTypeOptionableEquity : Return "Optionables"
            Case enuSymbolType.enuSymbolTypeOptionableEquityV2 : Return "OptionablesV2"
            Case Else : Return "Type" & CInt(nSymbolType)
        End Select
    End Function

    Public Function PriceTypeOf(ByVal nSymbolType As enuSymbolType) As enuPriceType
        Select Case nSymbolType
            Case enuSymbolType.enuSymbolTypeOptionableEquity : Return enuPriceType.enuOptionableStats
            Case enuSymbolType.enuSymbolTypeOptionableEquityV2 : Return enuPriceType.enuOptionableStatsV2
            Case Else : Return enuPriceType.enuOHLCV
        End Select
    End Function

    ''' <summary>
    ''' An industry-group symbol of the symbols database: "MG" and its numeric group code.
    ''' </summary>
    Public Function IsMGSymbol(ByVal sSymbol As String) As Boolean
        If sSymbol Is Nothing OrElse sSymbol.Length < 3 Then Return False
        If Not sSymbol.StartsWith("MG", StringComparison.OrdinalIgnoreCase) Then Return False
        For Each c As Char In sSymbol.Substring(2)
            If Not Char.IsDigit(c) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The index of the bar dated dDate; when there is none and not bExact, the first bar after
    ''' it. -1 when there is no such bar. The bars are in ascending date order.
    ''' </summary>
    Public Function FindBar(ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal dDate As Date, ByVal bExact As Boolean) As Integer
        Dim adDate(nNumBars - 1) As Date
        For i As Integer = 0 To nNumBars - 1
            adDate(i) = atBars(i).dDate
        Next
        Return FindBar(adDate, nNumBars, dDate, bExact)
    End Function

    Public Function FindBar(ByVal adDate() As Date, ByVal nNumBars As Integer, ByVal dDate As Date, ByVal bExact As Boolean) As Integer
        Dim nLow As Integer = 0
        Dim nHigh As Integer = nNumBars - 1
        Do While nLow <= nHigh
            Dim nMid As Integer = (nLow + nHigh) \ 2
            If adDate(nMid) = dDate Then Return nMid
            If adDate(nMid) < dDate Then nLow = nMid + 1 Else nHigh = nMid - 1
        Loop
        If bExact OrElse nLow >= nNumBars Then Return -1
        Return nLow
    End Function

    ''' <summary>Reads a history file's bars (ascending by date); False when the file is missing.</summary>
    Friend Function ReadHistoryFile(ByVal sFileName As String, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        nNumBars = 0
        atBars = New TypeBar() {}
        If Not File.Exists(sFileName) Then Return False

        Using oReader As New BinaryReader(File.OpenRead(sFileName))
            If New String(oReader.ReadChars(4)) <> HISTORY_FILE_MAGIC Then
                Throw New CNSException(enuNSError.enuBadData, "Not a history file: " & sFileName)
            End If
            Dim nPriceType As enuPriceType = CType(oReader.ReadInt32(), enuPriceType)
            Dim colBars As New List(Of TypeBar)
            Do While oReader.BaseStream.Position < oReader.BaseStream.Length
                Dim tBar As TypeBar
                tBar.FromBinary(oReader, nPriceType)
                colBars.Add(tBar)
            Loop
            atBars = colBars.ToArray()
            nNumBars = atBars.Length
        End Using
        Return True
    End Function

    ''' <summary>Writes bars (sorted by date first) as a history file of the price type.</summary>
    Friend Sub WriteHistoryFile(ByVal sFileName As String, ByVal nPriceType As enuPriceType, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        Dim atSorted(nNumBars - 1) As TypeBar
        Array.Copy(atBars, atSorted, nNumBars)
        Array.Sort(atSorted)

        Directory.CreateDirectory(Path.GetDirectoryName(sFileName))
        Using oWriter As New BinaryWriter(File.Create(sFileName))
            oWriter.Write(HISTORY_FILE_MAGIC.ToCharArray())
            oWriter.Write(CInt(nPriceType))
            For Each tBar As TypeBar In atSorted
                tBar.ToBinary(oWriter, nPriceType)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Bars of both sets by date: a bar of atNew replaces the one of atOld with the same date.
    ''' </summary>
    Friend Function MergeBars(ByVal atOld() As TypeBar, ByVal nOld As Integer, ByVal atNew() As TypeBar, ByVal nNew As Integer) As TypeBar()
        Dim colBars As New SortedList(Of Date, TypeBar)
        For i As Integer = 0 To nOld - 1
            colBars(atOld(i).dDate) = atOld(i)
        Next
        For i As Integer = 0 To nNew - 1
            colBars(atNew(i).dDate) = atNew(i)
        Next
        Dim atRet(colBars.Count - 1) As TypeBar
        colBars.Values.CopyTo(atRet, 0)
        Return atRet
    End Function

    ''' <summary>
    ''' One line of a daily data file: symbol, exchange, then the bar's values in the price type's
    ''' order (open, high, low, close, volume[, open interest], or the rate and the call and put
    ''' statistics). False for a blank or malformed line.
    ''' </summary>
    Friend Function ParseDataLine(ByVal sLine As String, ByVal dDate As Date, ByVal nPriceType As enuPriceType, ByRef sSymbol As String, ByRef sExchange As String, ByRef tBar As TypeBar) As Boolean
        If sLine Is Nothing OrElse sLine.Trim.Length = 0 Then Return False
        Dim asPart() As String = sLine.Split(","c)
        If asPart.Length < 3 Then Return False

        Dim afValue(asPart.Length - 3) As Single
        For i As Integer = 2 To asPart.Length - 1
            If Not Single.TryParse(asPart(i).Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, afValue(i - 2)) Then Return False
        Next
        sSymbol = asPart(0).Trim
        sExchange = asPart(1).Trim
        tBar = New TypeBar
        tBar.dDate = dDate

        If nPriceType = enuPriceType.enuOHLCV Then
            If afValue.Length < 5 Then Return False
            tBar.tQuote.SetQuote(afValue(0), afValue(1), afValue(2), afValue(3), afValue(4))
            If afValue.Length > 5 Then tBar.tQuote.fOpenInt = afValue(5)
        Else
            Dim nPer As Integer = If(nPriceType = enuPriceType.enuOptionableStatsV2, 8, 6)
            If afValue.Length < 1 + 2 * nPer Then Return False
            tBar.tQuote.fIR = afValue(0)
            tBar.tQuote.tIVCalls = IVParamsFrom(afValue, 1, nPriceType)
            tBar.tQuote.tIVPuts = IVParamsFrom(afValue, 1 + nPer, nPriceType)
        End If
        Return True
    End Function

    Private Function IVParamsFrom(ByVal afValue() As Single, ByVal nStart As Integer, ByVal nPriceType As enuPriceType) As TypeIVParams
        Dim tParams As TypeIVParams
        tParams.fIVA = afValue(nStart)
        tParams.fIVB = afValue(nStart + 1)
        tParams.fIVC = afValue(nStart + 2)
        tParams.fIVD = afValue(nStart + 3)
        tParams.fIVE = afValue(nStart + 4)
        tParams.fIVAvg = afValue(nStart + 5)
        If nPriceType = enuPriceType.enuOptionableStatsV2 Then
            tParams.fVolSum = afValue(nStart + 6)
            tParams.fOISum = afValue(nStart + 7)
        End If
        Return tParams
    End Function

    ''' <summary>The prefix of a daily data file of the kind: Q, C, S or D.</summary>
    Friend Function DataFilePrefix(ByVal nFileType As enuFileType) As String
        Select Case nFileType
            Case enuFileType.enuQuote : Return "Q"
            Case enuFileType.enuCorrections : Return "C"
            Case enuFileType.enuSplits : Return "S"
            Case enuFileType.enuDividends : Return "D"
            Case Else : Return "H"
        End Select
    End Function

End Module
