' Imports broker trade-history exports into the paper account. A loader walks each data row and
' the header in step, using GetSeparatorPosition and GetNextField to pair every value with its
' column name. GetSymbolDetails resolves the traded symbol, and LoadTransaction then opens,
' extends or closes a position in the shared open and historical collections while updating the
' caller's running counts. LoadIBFile expects tabs, while LoadMBTradingFile lets
' DetermineSeparator pick comma, tab or bar first. GetFolios collects account and folio pairs, and
' TestPortfolio with InitTestPosition exercises the account, position, order and confirmation
' routines on a "Test" account.
Imports System.IO
Imports VTBase80
Imports VTBrokerageUI80
Imports VTBrokerageUtility80
Imports VTUtility80
Imports VTVendorUtils80

Partial Public Class CPaperClient
    Implements IBrokerClient, IOTDataNotifyTicks, INSAnalyzeNotify

    ''' <summary>
    ''' Declared WithEvents so the confirmation form's events can be handled here; TestPortfolio
    ''' closes it after its confirmation step.
    ''' </summary>
    Private WithEvents moNotifyConfirm As frmNotifyConfirm

    ''' <summary>
    ''' Reads tab-separated rows after a header line the caller has already read. Each row that
    ''' resolves to a known symbol becomes one transaction passed to LoadTransaction. The ByRef
    ''' counters carry on from their incoming values. Returns False whenever sError ends up
    ''' non-empty.
    ''' </summary>
    Private Function LoadIBFile(ByVal sHeader As String, ByVal oReader As StreamReader, ByVal sAccountName As String, ByRef nOpenPositions As Integer, ByRef nHistPositions As Integer, ByRef sError As String) As Boolean

        Dim oPosition As IPosition
        Dim oPositionManager As IPositionManager

        Dim nCurrLine, nSeparatorIdx As Integer
        Dim tTransaction As IPosition.TypePositionTransaction
        Dim sLine, sField, sValue As String
        Dim sDescription, sCountry, sExchange As String
        Dim dMargin, dPriceFactor As Double
        Dim nSymbolType As enuSymbolType

        Dim sSeparator As String
        Dim sSymbol As String
        Dim bPostitionExists As Boolean, bTranExists As Boolean

        'Set Column separator - it's tab.
        sSeparator = vbTab

        sSymbol = Nothing

        'Initialize success
        LoadIBFile = False
        nCurrLine = 1

        'Read lines until the end of the file
        goMouse.Busy()
        While True

            nCurrLine = nCurrLine + 1

            'Read Next Line
            sLine = oReader.ReadLine()

            If sLine Is Nothing Then
                Exit While
            End If

            ' The first line containing "Query Name" ends the import, so anything after it is
            ' never parsed.
            If sLine.IndexOf("Query Name") <> -1 Then ' Quick and dirty for end of file
                Exit While
            End If

            If sLine.Length <> 0 Then
                ' A non-empty row without a single tab is treated as corrupt, and reading stops
                ' there; rows already loaded stay loaded.
                If sLine.IndexOf(sSeparator) = -1 Then
                    sError = "The file is corrupt."
                    Exit While
                End If

                'Create New postion object
                oPosition = New CPosition
                ' Clears every field left over from the previous row, so a column missing from
                ' this row leaves its value at the default.
                tTransaction = Nothing
                ' The loop consumes its copy of the header one field at a time, so every row
                ' starts again from the full header.
                sField = sHeader
                bTranExists = False

                ' Header and row are consumed in lockstep, and the loop stops on the row's
                ' separator index, so the row's field count decides how many passes run. On the
                ' last field, GetNextField returns the remainder and leaves the string unchanged.
                Do
                    'Parse field name from header first
                    'Set sField so that it will contain header for next pass
                    nSeparatorIdx = GetSeparatorPosition(sField, sSeparator)
                    sDescription = GetNextField(sField, nSeparatorIdx, sSeparator)

                    'Parse field content/value from Line next
                    'Set sField so that it will contain nextLine 
                    nSeparatorIdx = GetSeparatorPosition(sLine, sSeparator)
                    sValue = GetNextField(sLine, nSeparatorIdx, sSeparator)

                    ' Column names are compared upper-cased, and columns not listed below are
                    ' skipped without error.
                    Select Case sDescription.ToUpper
                        Case "DATE TIME" 'Load Date
                            If IsDate(sValue) Then
                                ' A bad value only records sError, and parsing of the row
                                ' continues; the error is reported once the row is finished.
                                tTransaction.dTransDate = CDate(sValue)
                            Else
                                sError = "The transaction date is not in date format."
                            End If
                        Case "SYMBOL" 'Load Symbol (Here symbol from IB is CUSIP (if available) + ticker. Let's translate that to our symbol!
                            ' On success GetSymbolDetails overwrites sValue with the stored
                            ' symbol, plus the country, exchange, type, margin and price factor
                            ' used below.
                            bTranExists = GetSymbolDetails(sValue, sCountry, sExchange, nSymbolType, dMargin, dPriceFactor, 13)
                            ' An unresolved symbol abandons the rest of the row and leaves
                            ' bTranExists False, so the row is skipped without setting an error.
                            If bTranExists = False Then Exit Do

                            'Check if all values are set
                            sSymbol = TL(sValue.ToUpper())
                            ' An open position with the same account, symbol, country, exchange
                            ' and type takes the new transaction instead of a fresh position.
                            bPostitionExists = mcolOpenPositions.ContainsPosition(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
                            If bPostitionExists Then
                                oPositionManager = mcolOpenPositions.Position(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
                                ' The fresh CPosition is replaced by the stored one, so a memo
                                ' read from a column before SYMBOL would be lost; columns after
                                ' SYMBOL write onto the stored position.
                                oPosition = oPositionManager.Position(sSymbol, nSymbolType)
                            Else
                                'Assign known values
                                oPosition.AccountName = sAccountName
                                oPosition.Symbol = sSymbol
                                oPosition.Country = sCountry
                                oPosition.Exchange = sExchange
                                oPosition.SymbolType = nSymbolType
                                oPosition.Margin = dMargin
                                oPosition.PriceFactor = dPriceFactor
                            End If
                        Case "DESCRIPTION" 'Load Memo
                            oPosition.Memo = TL(sValue)
                        Case "QUANTITY" 'Load Quantity
                            If IsNumeric(sValue) Then
                                ' Quantity, price, commission and amount are all parsed with CSng,
                                ' so values keep only Single precision even when the field is
                                ' Double.
                                tTransaction.fQuantity = CSng(sValue)
                            Else
                                sError = "The transaction quantity is not in numeric format."
                            End If
                        Case "PRICE" 'Load Price
                            If IsNumeric(sValue) Then
                                tTransaction.dPrice = CSng(sValue)
                            Else
                                sError = "The transaction price is not in numeric format."
                            End If
                        Case "COMMISSION" 'Load Commisions
                            If IsNumeric(sValue) Then
                                tTransaction.dCommission = CSng(sValue)
                            Else
                                sError = "The transaction commission is not in numeric format."
                            End If
                        Case "AMOUNT" 'Load Amount
                            If IsNumeric(sValue) Then
                                tTransaction.dAmount = CSng(sValue)
                            Else
                                sError = "The transaction amount is not in numeric format."
                            End If
                    End Select

                Loop Until nSeparatorIdx = -1 'We read all the fields

                'Check for errors!
                If sError IsNot Nothing AndAlso sError.Length > 0 Then
                    ' The first row with any format error shows a message naming its line and ends
                    ' the import; later rows are never read.
                    MsgBox(sError, , TL("Incorrect format on line %1", nCurrLine))
                    Exit While
                End If

                'Load Transaction
                If bTranExists Then
                    ' The amount handed on includes commission: Amount 1000 with Commission 5 is
                    ' passed as 1005.
                    LoadTransaction(sSymbol, sCountry, sExchange, nSymbolType, oPosition, tTransaction, bPostitionExists, tTransaction.dAmount + tTransaction.dCommission, nOpenPositions, nHistPositions)
                End If
            End If

        End While
        goMouse.Done()

        ' sError persists across rows, so any error recorded during the run makes the result
        ' False.
        If sError IsNot Nothing AndAlso sError.Length <> 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Same row-by-row scheme as LoadIBFile, but the separator is detected from the header. It also
    ''' combines separate date and time columns and two commission columns, and forces the quantity
    ''' sign from a buy/sell code.
    ''' </summary>
    Private Function LoadMBTradingFile(ByVal sHeader As String, ByVal oReader As StreamReader, ByVal sAccountName As String, ByRef nOpenPositions As Integer, ByRef nHistPositions As Integer, ByRef sError As String) As Boolean

        Dim oPosition As IPosition
        Dim oPositionManager As IPositionManager
        Dim nCurrLine, nHours, nMinutes, nSeconds, nSeparatorIdx As Integer
        Dim tTransaction As IPosition.TypePositionTransaction
        Dim sLine, sField, sValue As String
        Dim sDescription, sCountry, sExchange As String
        Dim dMargin, dPriceFactor As Double
        Dim nSymbolType As enuSymbolType
        Dim dDate As Date
        Dim bIsBuy, bIsSell As Boolean
        Dim fCommission1, fCommission2 As Single

        Dim sSeparator As String
        Dim sSymbol As String
        Dim bPostitionExists As Boolean, bTranExists As Boolean

        sSymbol = Nothing

        'Initialize success
        LoadMBTradingFile = False
        nCurrLine = 1

        'Read lines until the end of the file
        goMouse.Busy()

        'determine what the separator is based on the field count
        sSeparator = DetermineSeparator(sHeader, sError)

        ' DetermineSeparator sets sError when the header has no delimiter; then no rows are read
        ' and the function returns False.
        If sError Is Nothing OrElse sError.Length = 0 Then

            While True

                nCurrLine = nCurrLine + 1

                'Read Next Line
                sLine = oReader.ReadLine()

                If sLine Is Nothing Then
                    Exit While
                End If

                If sLine.Length <> 0 Then
                    If sLine.IndexOf(sSeparator) = -1 Then
                        sError = "The file is corrupt."
                        Exit While
                    End If

                    'Create New postion object
                    oPosition = New CPosition
                    ' Per-row state is reset here; dDate is not, so a row without TRADEDATE reuses
                    ' the previous row's date.
                    tTransaction = Nothing
                    sField = sHeader
                    fCommission1 = 0.0
                    fCommission2 = 0.0
                    bIsBuy = False
                    bIsSell = False
                    bTranExists = False

                    Do
                        'Parse field name from header first
                        'Set sField so that it will contain header for next pass
                        nSeparatorIdx = GetSeparatorPosition(sField, sSeparator)
                        sDescription = GetNextField(sField, nSeparatorIdx, sSeparator)

                        'Parse field content/value from Line next
                        'Set sField so that it will contain nextLine 
                        nSeparatorIdx = GetSeparatorPosition(sLine, sSeparator)
                        sValue = GetNextField(sLine, nSeparatorIdx, sSeparator)

                        Select Case sDescription.ToUpper
                            Case "TRADEDATE" 'Load Date
                                If IsDate(sValue) Then
                                    ' Only the date part is kept here; EXECUTIONTIME builds the
                                    ' full timestamp from it, so TRADEDATE must come before
                                    ' EXECUTIONTIME in the header.
                                    dDate = CDate(sValue) 'send in date only. Price is irrelevant
                                Else
                                    sError = "The transaction date is not in date format."
                                End If
                            Case "EXECUTIONTIME" 'Load Time - should be in the format HHMM. But double check to make sure it doesn't change
                                If IsNumeric(sValue) Then
                                    ' Four digits are read as HHMM with zero seconds. Longer
                                    ' values take the last two digits as seconds, the two before
                                    ' as minutes and the rest as hours. For example "93015" gives
                                    ' 9 h, 30 min, 15 s, and "1405" gives 14:05:00.
                                    If sValue.Length >= 4 Then
                                        If sValue.Length = 4 Then
                                            nSeconds = 0
                                            nMinutes = CInt(sValue.Substring(2, 2))
                                            nHours = CInt(sValue.Substring(0, 2))
                                        Else
                                            nSeconds = CInt(sValue.Substring(sValue.Length - 2, 2))
                                            nMinutes = CInt(sValue.Substring(sValue.Length - 4, 2))
                                            nHours = CInt(sValue.Substring(0, sValue.Length - 4))
                                        End If

                                        ' The time text, for example " 9:30:15", is appended to
                                        ' dDate's string form, and CDate parses the combined text.
                                        sValue = " " & nHours & ":" & nMinutes & ":" & nSeconds
                                        dDate.AddHours(nHours)
                                        dDate.AddMinutes(nMinutes)
                                        dDate.AddSeconds(nSeconds)
                                        tTransaction.dTransDate = CDate(dDate & sValue) 'create the transactions date
                                    Else
                                        ' Fewer than four digits gives the trade date with no time
                                        ' of day.
                                        tTransaction.dTransDate = CDate(CStr(dDate)) 'create the transactions date
                                    End If

                                Else
                                    sError = "The transaction time is not in date format."
                                End If
                            Case "CUSIPSYMBOL" 'Load Symbol (Here Symbol was resolved to our format
                                ' The same lookup as the IB loader but with vendor id 12, which
                                ' does not trigger month-name translation.
                                bTranExists = GetSymbolDetails(sValue, sCountry, sExchange, nSymbolType, dMargin, dPriceFactor, 12)
                                If bTranExists = False Then Exit Do

                                'Check if all values are set
                                sSymbol = TL(sValue.ToUpper())
                                bPostitionExists = mcolOpenPositions.ContainsPosition(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
                                If bPostitionExists Then
                                    oPositionManager = mcolOpenPositions.Position(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
                                    oPosition = oPositionManager.Position(sSymbol, nSymbolType)
                                Else
                                    'Assign known values
                                    oPosition.AccountName = sAccountName
                                    oPosition.Symbol = sSymbol
                                    oPosition.Country = sCountry
                                    oPosition.Exchange = sExchange
                                    oPosition.SymbolType = nSymbolType
                                    oPosition.Margin = dMargin
                                    oPosition.PriceFactor = dPriceFactor
                                End If
                            Case "SHORTDESCRIPTION" 'Load Memo
                                oPosition.Memo = TL(sValue)
                            Case "BUYSELLCODE"
                                ' Only an exact upper-case "B" or "S" sets a flag; any other code
                                ' leaves the quantity's sign as it appears in the file.
                                bIsBuy = sValue = "B"
                                bIsSell = sValue = "S"
                            Case "QUANTITY" 'Load Quantity
                                If IsNumeric(sValue) Then
                                    tTransaction.fQuantity = CSng(sValue) 'we now know the sign of the transaction, accounting for CRs 
                                Else
                                    sError = "The transaction quantity is not in numeric format."
                                End If
                            Case "PRICE" 'Load Price
                                If IsNumeric(sValue) Then
                                    tTransaction.dPrice = CSng(sValue)
                                Else
                                    sError = "The transaction price is not in numeric format."
                                End If
                            Case "COMMISSIONGROSSCALCULATED" 'Load Commisions
                                If IsNumeric(sValue) Then
                                    ' The two commission columns are held separately and summed
                                    ' only after the whole row has been read.
                                    fCommission1 = CSng(sValue)
                                Else
                                    sError = "The transaction commission is not in numeric format."
                                End If
                            Case "OTHERCOMMISSION" 'Load Commisions
                                If IsNumeric(sValue) Then
                                    fCommission2 = CSng(sValue)
                                Else
                                    sError = "The transaction commission is not in numeric format."
                                End If
                            Case "NETAMOUNT" 'Load Amount
                                If IsNumeric(sValue) Then
                                    tTransaction.dAmount = CSng(sValue)
                                Else
                                    sError = "The transaction amount is not in numeric format."
                                End If
                        End Select

                    Loop Until nSeparatorIdx = -1 'We read all the fields

                    'Check for errors!
                    If sError IsNot Nothing AndAlso sError.Length > 0 Then
                        MsgBox(sError, , TL("Incorrect format on line %1", nCurrLine))
                        Exit While
                    End If

                    'Load Transaction
                    If bTranExists Then
                        ' Total commission is the sum of both columns, for example 4.95 + 0.05 =
                        ' 5.
                        tTransaction.dCommission = fCommission1 + fCommission2

                        If bIsBuy = True Then
                            ' The side code wins over the file's sign: quantity -200 on a "B" row
                            ' becomes 200, and 200 on an "S" row becomes -200.
                            tTransaction.fQuantity = Math.Abs(tTransaction.fQuantity) ' force positive to be buy
                        End If

                        If bIsSell = True Then
                            tTransaction.fQuantity = -Math.Abs(tTransaction.fQuantity) ' force negative to be sell
                        End If

                        ' Unlike the IB loader, only NetAmount is passed as the amount, with no
                        ' commission added.
                        LoadTransaction(sSymbol, sCountry, sExchange, nSymbolType, oPosition, tTransaction, bPostitionExists, tTransaction.dAmount, nOpenPositions, nHistPositions)
                    End If
                End If

            End While
        End If

        goMouse.Done()

        If sError IsNot Nothing AndAlso sError.Length <> 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Picks the delimiter by counting how many pieces the header splits into on comma, tab and
    ''' bar. A tab-split pass then checks whether every field ends with a comma or bar. Returns
    ''' Nothing and sets sError only on the no-delimiter path.
    ''' </summary>
    Private Function DetermineSeparator(ByVal sHeader As String, ByRef sError As String) As String

        Dim nIdx As Integer
        Dim aSeperators As String()
        Dim sField As String
        Dim bIsComma, bIsBar As Boolean

        ' Split returns one more piece than there are separators, so "Date,Price,Qty" gives 3
        ' here.
        aSeperators = sHeader.Split(Convert.ToChar(","))
        Dim nCommaCount As Integer = aSeperators.Length

        aSeperators = sHeader.Split(Convert.ToChar(vbTab))
        Dim nTabCount As Integer = aSeperators.Length

        aSeperators = sHeader.Split(Convert.ToChar("|"))
        Dim nBarCount As Integer = aSeperators.Length

        ' Comma wins ties: a header with 3 comma pieces and 3 tab pieces is read as
        ' comma-separated.
        If nCommaCount >= nTabCount AndAlso nCommaCount >= nBarCount Then
            Return ","
        End If

        ' Bar is chosen only when it strictly outnumbers both others; otherwise tab leads and the
        ' field check below runs.
        If nBarCount > nTabCount AndAlso nBarCount > nCommaCount Then
            Return "|"
        End If

        bIsComma = True
        bIsBar = True
        ' Walks the header at each tab and trims spaces and tabs from every field but the last.
        ' bIsComma or bIsBar stays True only if each such field ends in that character, as in
        ' "A,<tab>B,<tab>C". The header is ByVal, so consuming it here does not affect the caller.
        Do

            'Parse field name
            nIdx = GetSeparatorPosition(sHeader, vbTab)
            sField = GetNextField(sHeader, nIdx, ",")
            If nIdx <> -1 Then
                bIsComma = bIsComma And sField.EndsWith(",")
                bIsBar = bIsBar And sField.EndsWith("|")
            End If

        Loop Until nIdx = -1

        If nTabCount <= 0 Then
            sError = "No delimiter found."
            Return Nothing
        ElseIf bIsComma = True Then
            Return ","
        ElseIf bIsBar = True Then
            Return "|"
        End If

        ' A tab-led header whose fields do not all end in comma or bar is read as tab-separated.
        Return vbTab

    End Function

    ''' <summary>
    ''' Resolves raw file text to a stored symbol, first directly and then through the vendor symbol
    ''' map when nVendorId is not -1. On success the ByRef arguments are replaced with the stored
    ''' symbol's values. Returns False when the symbol cannot be found or when no symbol info comes
    ''' back for it.
    ''' </summary>
    Private Function GetSymbolDetails(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String,
                                      ByRef nSymbolType As enuSymbolType, ByRef dMargin As Double, ByRef dPriceFactor As Double,
                                      ByVal nVendorId As Integer) As Boolean

        Dim oNSSymbol As INSSymbol
        Dim oVendorUtil As CVendorsUtils

        Dim tDefaultSymbol, tStoredSymbol As tSymbol
        Dim bSymbolFound As Boolean

        'Check if symbol already exists in database
        tDefaultSymbol.sSymbol = sSymbol
        tDefaultSymbol.nSymbolType = -1
        bSymbolFound = moDataManager.ResolveSymbol(tDefaultSymbol, tDefaultSymbol, tStoredSymbol)

        ' The vendor fallback runs only after a failed direct lookup; passing -1 for the vendor
        ' skips it.
        If bSymbolFound = False And Not nVendorId = -1 Then

            ' Only vendor id 13 gets month-name translation before mapping; the rewritten text is
            ' written back to the caller's sSymbol even if the later lookup fails.
            If nVendorId = 13 Then
                sSymbol = TranslateSymbolMonth(sSymbol)
            End If

            'Try to resolve, using vendor specific (MB for instance)
            'symbology
            oVendorUtil = CVendorsUtils.GetInstance
            ' The vendor database is opened from AppPath\Dlls\Vendors.otd on each call and
            ' disposed straight after the single translation.
            oVendorUtil.InitDatabase(AppPath & "\Dlls\Vendors.otd")

            ' Translate it to our symbol
            tDefaultSymbol.sSymbol = oVendorUtil.NirvSymbol(nVendorId, "", sSymbol, "", "", VTBase80.enuSymbolType.symtStock)
            oVendorUtil.Dispose()

            'Check if after Vendor->internal conversion symbol is in database
            bSymbolFound = moDataManager.ResolveSymbol(tDefaultSymbol, tDefaultSymbol, tStoredSymbol)
        End If

        If bSymbolFound Then
            ' The caller's symbol text is replaced by the stored symbol, which is why the loaders
            ' upper-case sValue only after this call.
            sSymbol = tStoredSymbol.sSymbol
            sCountry = tStoredSymbol.sCountry
            sExchange = tStoredSymbol.sExchange
            nSymbolType = tStoredSymbol.nSymbolType

            moOTUtility.GetSymbolInfo(sSymbol, sCountry, oNSSymbol)
            ' Country, exchange and type have already been overwritten when this returns False;
            ' the loaders then skip the row.
            If oNSSymbol Is Nothing Then
                Return False
            Else
                dMargin = oNSSymbol.Margin
                dPriceFactor = oNSSymbol.PriceFactor
            End If
        End If

        Return bSymbolFound

    End Function

    ''' <summary>
    ''' Replaces a three-letter month name with its one-letter month code. The text is read as base,
    ''' one dropped character, month and three-character year. "ES JUN123" becomes "ESM123". Text
    ''' shorter than 7 characters, or a month not in the table, passes through unchanged apart from
    ''' the dropped character.
    ''' </summary>
    Private Function TranslateSymbolMonth(ByVal sSymbol As String) As String
        Dim nLength As Integer
        Dim sBase As String
        Dim sMonth As String
        Dim sYear As String

        nLength = sSymbol.Length
        If (nLength < 7) Then Return (sSymbol)

        sYear = sSymbol.Substring(nLength - 3, 3) ' The 3 digital year
        sMonth = sSymbol.Substring(nLength - 6, 3) ' May be our month, or the index of the mmm version
        ' The character just before the month, usually a space, is not part of the base and is
        ' dropped.
        sBase = sSymbol.Substring(0, nLength - 7)

        Select Case sMonth.ToUpper

            Case "JAN" : sMonth = "F"
            Case "FEB" : sMonth = "G"
            Case "MAR" : sMonth = "H"
            Case "APR" : sMonth = "J"
            Case "MAY" : sMonth = "K"
            Case "JUN" : sMonth = "M"
            Case "JUL" : sMonth = "N"
            Case "AUG" : sMonth = "Q"
            Case "SEP" : sMonth = "U"
            Case "OCT" : sMonth = "V"
            Case "NOV" : sMonth = "X"
            Case "DEC" : sMonth = "Z"

        End Select

        Return (sBase & sMonth & sYear)

    End Function

    ''' <summary>
    ''' Adds one parsed row to a position. When the position already exists, it is removed from the
    ''' open list and re-added as open or historical depending on whether the new quantity nets it
    ''' to zero. A new position is registered with a manager and added as open. nOpenPositions and
    ''' nHistPositions are adjusted to match.
    ''' </summary>
    Private Sub LoadTransaction(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oPosition As IPosition, ByVal tTransaction As IPosition.TypePositionTransaction, ByVal bPositionExists As Boolean, ByVal dAmount As Double, ByRef nOpenPositions As Integer, ByRef nHistPositions As Integer)

        Dim nAction As IOrder.enuOrderAction
        Dim oDP As CNSDPBase
        Dim oTradePeriod As INSTradePeriodPC = Nothing
        Dim oPositionCopy As IPosition
        Dim oPositionManager As IPositionManager

        ' Daily bars, compression 1, are fetched only to obtain a trade period for bar-aligned
        ' entry and exit dates; with no records those dates stay unset.
        oDP = moDataManager.GetDP(sSymbol, sCountry, sExchange, nSymbolType, enuPeriodicity.oneDay, 1)
        If oDP IsNot Nothing AndAlso oDP.NumRec > 0 Then
            oTradePeriod = oDP.TradePeriod(enuPeriodicity.oneDay, 1)
        End If

        'Check if it's OPEN/INT/ADD
        If oPosition.NumTransactions = 0 Then
            nAction = IIf(tTransaction.fQuantity > 0, IOrder.enuOrderAction.Buy, IOrder.enuOrderAction.SellShort)
        Else
            nAction = IIf(tTransaction.fQuantity < 0, IOrder.enuOrderAction.Sell, IOrder.enuOrderAction.BuyToCover)
        End If

        'Add Transaction
        oPosition.AddTransaction("", tTransaction.dTransDate, nAction, IOrder.enuOrderType.vtOrdTypeMarketOnClose, tTransaction.fQuantity, tTransaction.dPrice, tTransaction.dCommission, tTransaction.dFees, dAmount)

        ' The transaction has already been added above, so the copy made here includes it.
        If bPositionExists Then
            'When we add a transaction to exisiting postion, we need to update Cost, MTM, Preiod or
            'position can be closed, or added to Historical colllection.
            'We don't want to do any of this in position is not mine i.e. don't exists at all
            'or if its manual position

            'If we are CLOSING a position we want to save exit and realized P/L info
            oPositionCopy = New CPosition
            oPositionCopy.CopyProperties(oPosition)

            If mcolOpenPositions.ContainsPosition(oPosition.ManagerID) Then
                ' Takes back what was counted for this position before the new row, one per
                ' earlier transaction; the row is counted again when the copy is re-added.
                nOpenPositions = nOpenPositions - (oPosition.Transactions.Length - 1)
                ' All transactions are deleted before RemoveOpenPositionEx, so the removed open
                ' entry carries nothing; the copy keeps the history.
                While oPosition.Transactions.Length > 0
                    oPosition.DeleteTransaction(0)
                End While
                oPosition.AggregateQuantity = 0

                RemoveOpenPositionEx(oPosition, True)

                'Check if closing
                Dim oTransaction As IPosition.TypePositionTransaction
                ' Closing means the copy's aggregate quantity plus this row nets to zero: holding
                ' 100 and selling -100 closes, while selling -40 leaves 60 open.
                If (oPositionCopy.AggregateQuantity + tTransaction.fQuantity) = 0 Then
                    oPositionCopy.ExitDate = tTransaction.dTransDate
                    oPositionCopy.ExitPrice = tTransaction.dPrice
                    If oTradePeriod IsNot Nothing Then
                        oPositionCopy.BarExitDate = oTradePeriod.MakeTradeDate(oPositionCopy.ExitDate)
                    End If

                    ' Realized P/L is the plain sum of every transaction's dAmount on the copy,
                    ' including the closing row.
                    oPositionCopy.RealizedPL = 0
                    For Each oTransaction In oPositionCopy.Transactions
                        oPositionCopy.RealizedPL = oPositionCopy.RealizedPL + oTransaction.dAmount
                    Next

                    'Add to Hist Positons
                    If mcolHistPositions.ContainsPosition(oPositionCopy.ManagerID) Then
                        AddPosition(oPositionCopy, True, True)
                        nHistPositions = nHistPositions + 1
                    End If
                Else
                    'It's not closing, add to open positions collection
                    oPositionCopy.AggregateQuantity = oPositionCopy.AggregateQuantity + tTransaction.fQuantity
                    ' The still-open copy is re-added under the same historical-collection check,
                    ' and all its transactions count toward nOpenPositions.
                    If mcolHistPositions.ContainsPosition(oPositionCopy.ManagerID) Then
                        AddPosition(oPositionCopy, False, False)
                        'add all transaction to open position count
                        'Needs to be here because not added to
                        'account as a position, would otherwise add it to account
                        nOpenPositions = nOpenPositions + oPositionCopy.Transactions.Length
                    End If
                End If
            End If

        Else
            'This position does not alrwady exists
            oPosition.EntryDate = tTransaction.dTransDate
            ' Entry date, entry price and last price all come from this first row, and the
            ' position is fixed to daily bars, compression 1.
            oPosition.EntryPrice = tTransaction.dPrice
            oPosition.LastPrice = tTransaction.dPrice
            oPosition.AggregateQuantity = tTransaction.fQuantity
            oPosition.Periodicity = enuPeriodicity.oneDay
            oPosition.Compression = 1

            If oTradePeriod IsNot Nothing Then
                oPosition.BarEntryDate = oTradePeriod.MakeTradeDate(oPosition.EntryDate)
            End If

            'And add to master list of positions
            If mcolOpenPositions.ContainsPosition(oPosition.ManagerID) = False Then
                oPositionManager = CBrokerUtils.CreatePosition(oPosition)
                mcolOpenPositions.AddPosition(oPositionManager)
                oPosition.ManagerID = oPositionManager.ID
            End If

            AddPosition(oPosition, False, False)
            nOpenPositions = nOpenPositions + 1
        End If

    End Sub

    ''' <summary>
    ''' Returns the text before index nDelimiter and cuts that field plus its separator off the
    ''' front of sLine. An index of -1 means the last field: the whole remainder is returned and
    ''' sLine is left unchanged, which is what lets the loaders' loops stop. Trimming is skipped for
    ''' tab-separated input.
    ''' </summary>
    Private Function GetNextField(ByRef sLine As String, ByVal nDelimiter As Integer, ByVal sDelimiter As String) As String

        'Check if we are at the last field
        If nDelimiter = 0 Then
            GetNextField = ""
        ElseIf nDelimiter <> -1 Then
            GetNextField = sLine.Substring(0, nDelimiter)
        Else
            GetNextField = sLine
        End If

        'If end of line, return as is
        If nDelimiter = -1 AndAlso GetNextField.Length() = 0 Then
            Exit Function
        End If

        'Get rid of starting and ending spaces and tabs
        If sDelimiter <> vbTab Then
            GetNextField = GetNextField.TrimStart(Convert.ToChar(" "))
            GetNextField = GetNextField.TrimStart(Convert.ToChar(vbTab))

            GetNextField = GetNextField.TrimEnd(Convert.ToChar(" "))
            GetNextField = GetNextField.TrimEnd(Convert.ToChar(vbTab))
        End If

        'If string is inside "" quotes, get rid of them too.
        If GetNextField.IndexOf("""") = 0 AndAlso GetNextField.LastIndexOf("""") = (GetNextField.Length() - 1) Then
            GetNextField = GetNextField.Substring(1, GetNextField.Length - 2)
        End If

        'Get next field text, and leave remaining line unparsed
        sLine = sLine.Remove(0, nDelimiter + 1)

        'Get rid of any spaces and tabs in the beginning of remaining line
        If sDelimiter <> vbTab Then
            sLine = sLine.TrimStart(Convert.ToChar(" "))
            sLine = sLine.TrimStart(Convert.ToChar(vbTab))
        End If

    End Function

    ''' <summary>
    ''' Returns the index of the first separator that is not inside the first quoted span of the
    ''' line. For "A,B",C the comma at 2 lies between the quotes at 0 and 4, so 5 is returned.
    ''' Returns -1 when there is no separator.
    ''' </summary>
    Private Function GetSeparatorPosition(ByVal sLine As String, ByVal sSeparator As String) As Integer

        Dim nQuoteStart, nQuoteEnd, nSeparatorIdx As Integer

        'Hanlde "" case. Get rid of them, and account for commas inside "" marks
        'Separator can be either "," or vbTab
        nQuoteStart = sLine.IndexOf("""")
        nQuoteEnd = sLine.IndexOf("""", nQuoteStart + 1)
        nSeparatorIdx = sLine.IndexOf(sSeparator)
        ' Only the first pair of quotes is checked; separators inside a later quoted span are
        ' treated as real separators.
        If nQuoteStart <> -1 And nQuoteEnd <> -1 And nQuoteStart < nSeparatorIdx And nSeparatorIdx < nQuoteEnd Then
            'We have a case with "" marks, and the comma or tab is inside
            Return sLine.IndexOf(sSeparator, nQuoteEnd + 1)
        Else
            Return nSeparatorIdx
        End If

    End Function

    ''' <summary>
    ''' Reads a comma-separated file whose header it consumes itself and collects each row's Account
    ''' Name and Folio Name into two parallel arrays. Rows missing either value are skipped. Returns
    ''' whether any folio was stored.
    ''' </summary>
    Private Function GetFolios(ByVal oReader As StreamReader, ByRef asAccounts As String(), ByRef asFolios As String()) As Boolean

        Dim sHeader, sLine As String
        Dim sField, sFieldName, sValue As String
        Dim sAccount, sFolio As String
        Dim nIdx As Integer
        Dim nCount As Integer

        'Get Header
        sHeader = oReader.ReadLine()

        'Read lines until the end of the file
        While True

            'Read Next Line
            sLine = oReader.ReadLine()

            If sLine Is Nothing Then
                Exit While
            End If

            If sLine.Length <> 0 Then
                'This fix is MB specific. The GCL file has a duplicate of the header line
                If sLine.IndexOf("*****") > 0 Then
                    ' A line containing "*****" after its first character ends the scan early with
                    ' True, whether or not any folio was stored.
                    Return True
                End If

                sField = sHeader
                sAccount = ""
                sFolio = ""

                Do
                    'Parse field name from header first
                    'Set sField so that it will contain header for next pass
                    nIdx = sField.IndexOf(",")
                    ' Splits on plain commas, so quoted values containing commas are not kept
                    ' together here, unlike in the loaders.
                    sFieldName = GetNextField(sField, nIdx, ",")

                    'Parse field content/value from Line next
                    'Set sField so that it will contain nextLine 
                    nIdx = sLine.IndexOf(",")
                    sValue = GetNextField(sLine, nIdx, ",")

                    ' Column names must match exactly, including case, unlike the upper-cased
                    ' comparisons in the loaders.
                    Select Case sFieldName
                        Case "Account Name"
                            sAccount = sValue
                        Case "Folio Name"
                            sFolio = sValue
                    End Select
                Loop Until nIdx = -1 'We read all the fields

                'If the folio is not blank then store it
                If sFolio.Length > 0 AndAlso sAccount.Length > 0 Then
                    ' The arrays grow by one on each stored pair, starting from index 0, so equal
                    ' indices always belong to the same row.
                    ReDim Preserve asAccounts(nCount), asFolios(nCount)
                    asAccounts(nCount) = sAccount
                    asFolios(nCount) = sFolio
                    nCount = nCount + 1
                End If
            End If

        End While

        Return UBound(asFolios) >= 0

    End Function

    ''' <summary>
    ''' Runs a smoke test on a temporary "Test" account: account creation, one open and one
    ''' historical position, two limit orders, bulk close and cancel, notifications, confirmations,
    ''' then deletion. Failures are counted, logged and rethrown. The outer handler catches only
    ''' what FilterNativeException accepts.
    ''' </summary>
    Public Sub TestPortfolio(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

        Dim sEH As String = String.Empty

        Try
            Dim sError As String = Nothing

            ' The whole run counts as one test, whichever step fails.
            nNumTests += 1

            '   Break all account deletions so that we can jump out of the code and clean up
            Try
                'Disply Portfolio info
                ShowAccountInfo()

                '   Test the portfolio and account adding functions
                AddAccount("Test", "Test", 10000, InitializeCommissions(), 0.5, False, sError)

                '   Test the position and transaction functions
                Dim oPosition = InitTestPosition("Test", "AA", False)

                ' AA is added as an open position and DELL, built with a closing sell, as a
                ' historical one.
                AddPosition(oPosition, False, False)

                oPosition = InitTestPosition("Test", "DELL", True)

                AddPosition(oPosition, True, True)

                ShowPositionInfo()

                '   Test the order and confirmation functions
                Dim tPlaceOrderDetails As IBrokerClient.TypePlaceOrderDetails

                ' Both orders share this structure: a day limit buy of 100 CSCO, then the same
                ' settings reused as a sell of GOOG.
                tPlaceOrderDetails.sAccountName = "Test"
                tPlaceOrderDetails.sSymbol = "CSCO"
                tPlaceOrderDetails.nPeriodicity = enuPeriodicity.oneDay
                tPlaceOrderDetails.nCompression = 1
                tPlaceOrderDetails.nOrderAction = IOrder.enuOrderAction.Buy
                tPlaceOrderDetails.nOrderType = IOrder.enuOrderType.vtOrdTypeLimit
                tPlaceOrderDetails.nOrderTIF = IOrder.enuTimeInForce.vtOrdTIFDay
                tPlaceOrderDetails.sOrderRoute = COrderUtils.DefaultRoute
                tPlaceOrderDetails.fQuantity = 100
                PlaceOrder(tPlaceOrderDetails, "")

                tPlaceOrderDetails.sSymbol = "GOOG"
                tPlaceOrderDetails.nOrderAction = IOrder.enuOrderAction.Sell
                PlaceOrder(tPlaceOrderDetails, "")

                ShowOrderInfo()

                ' The account's open orders are captured before the bulk cancel below, so the
                ' confirmation and cancel loops still have them.
                Dim oOpenOrders = mcolOpenOrders.OrdersByAccount("Test")

                '    Disply Notification
                CloseAllPositionsInAccount("Test", sError)
                CancelAllOrdersInAccount("Test", sError)
                moNSManager.Close()
                ShowNotifications()

                '    Display Confirmation
                Dim oOrder As IOrder
                ' Each captured order gets an open confirmation first and is then cancelled
                ' individually, in two separate passes.
                For Each oOrder In oOpenOrders
                    AddOpenConfirmation(oOrder)
                Next
                For Each oOrder In oOpenOrders
                    CancelOrder(oOrder.OrderNumber, sError)
                Next
                moNotifyConfirm.Close()

                '   Test the remove functions
                DeleteAccount("Test", sError)
            Catch ex As Exception
                ' The failure is counted and logged, and sError is added when a step set it,
                ' before the exception is rethrown to the caller.
                nNumFailed += 1
                Log("An error occurred while testing the portfolio.")
                If sError IsNot Nothing AndAlso sError.Length > 0 Then
                    Log(TL(sError))
                End If

                Throw ex
            Finally
                ' Runs on success and failure alike, so the process status always ends at "Done.".
                goProcess.ProcessMajor = "Done."

            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEH)
            ' The text the filter placed in sEH is appended to the managed stack trace in the
            ' error log.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a daily position with one buy of 100 at 66.66 entered today. For a historical
    ''' position it adds a sell of 100 at 77.77 with exit fields; otherwise it sets aggregate
    ''' quantity 100. Symbol details are filled from moOTUtility when available.
    ''' </summary>
    Private Function InitTestPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal bHistorical As Boolean) As IPosition
        Dim oPosition As IPosition

        oPosition = New CPosition
        oPosition.AccountName = sAccountName
        oPosition.Symbol = sSymbol
        oPosition.Periodicity = enuPeriodicity.oneDay
        oPosition.Compression = 1

        If moOTUtility IsNot Nothing Then
            Dim oNSSymbol As INSSymbol

            ' The lookup is always made for country "US", and the returned symbol, exchange, type,
            ' price factor and margin replace the values set above.
            moOTUtility.GetSymbolInfo(sSymbol, "US", oNSSymbol)

            oPosition.Symbol = oNSSymbol.Symbol.ToUpper()
            oPosition.Country = oNSSymbol.Country
            oPosition.Exchange = oNSSymbol.Exchange
            oPosition.SymbolType = oNSSymbol.SymbolType
            oPosition.PriceFactor = oNSSymbol.PriceFactor
            oPosition.Margin = oNSSymbol.Margin
        End If

        oPosition.EntryDate = Today
        oPosition.EntryPrice = 66.66F

        oPosition.LastPrice = 66.66F

        ' The amount is quantity times the Single price, so 100 × 66.66F gives 6666.00048828125
        ' rather than 6666; the sell below likewise gives -7776.99951171875.
        oPosition.AddTransaction("", Today, IOrder.enuOrderAction.Buy, IOrder.enuOrderType.vtOrdTypeMarketOnClose, 100, 66.66F, 0, 0, 6666.00048828125)

        If bHistorical Then
            ' The sell is stamped Now while the buy uses Today, so the exit falls later on the
            ' same day as the entry.
            oPosition.AddTransaction("", Now, IOrder.enuOrderAction.Sell, IOrder.enuOrderType.vtOrdTypeMarketOnClose, -100, 77.77F, 0, 0, -7776.99951171875)
            oPosition.ExitDate = Now
            oPosition.ExitPrice = 77.77F
        Else
            oPosition.AggregateQuantity = 100
        End If

        oPosition.Memo = TL("Memo")

        Return oPosition
    End Function

End Class
