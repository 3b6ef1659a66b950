' Models an order message in either single-leg or multi-leg form, whose body is a series of
' tag=value fields separated by Chr(1). The shared CreateMsg overloads build that body from order
' values, and the read-only properties parse it back through GetField. The public constructor
' passes the single-leg CreateMsg output to CMessage, while the Friend constructor wraps a message
' string it is given. Per-leg readers first call IsMultiLeg, which checks field 167 for MLEG, and
' then read either the repeating leg fields by leg index or the plain order fields. Each property
' and function catches exceptions that modOTError.FilterNativeException accepts and logs them,
' then returns whatever its result holds at that point, normally the type's default.
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBrokerageUtility80.Utility
Imports VTUtility80
Imports VTBase80

Imports VTTradePlanEngine80

Public Class CMessageD_OrderSingle
    Inherits CMessage

    ''' <summary>
    ''' A new order to send; the body is the one CreateMsg makes of the same values.
    ''' </summary>
    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal sCustomerAccount As String, ByVal sOrderID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sSecurityType As String, ByVal dOptFutExpiration As Date, ByVal bOptCall As Boolean, ByVal dOptStrikePrice As Double, ByVal nOrderQuantity As Integer, ByVal sOrderDirection As String, ByVal sOrderType As Char, ByVal sTIF As Char, ByVal dGoodTillDate As Date, ByVal dLimitPrice As Double, ByVal dStopPrice As Double, ByVal sOrderRoute As String, ByVal sExecInstructions As String, ByVal bHidden As Boolean, ByVal dUTCTransactionTime As Date)
        ' CreateMsg runs before the base constructor, so the body is complete when CMessage
        ' receives it; if CreateMsg logs an exception, the base gets Nothing as the body.
        MyBase.New(nSendToType, sSendTo, CreateMsg(sCustomerAccount, sOrderID, sSymbol, sCountry, sExchange, sSecurityType, dOptFutExpiration, bOptCall, dOptStrikePrice, nOrderQuantity, sOrderDirection, sOrderType, sTIF, dGoodTillDate, dLimitPrice, dStopPrice, sOrderRoute, sExecInstructions, bHidden, dUTCTransactionTime))
    End Sub

    ''' <summary>
    ''' Wraps a message string that already exists, with bReceived passed straight through; no
    ''' fields are built or checked here.
    ''' </summary>
    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    ''' <summary>
    ''' The "D" returned here is also the first part of the key that UniquePossibleDupeKey builds.
    ''' </summary>
    Public Overrides ReadOnly Property MsgType() As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                MsgType = "D"
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                Name = "D-OrderSingle"
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Fixed to True for every order of this class; only the base class decides what the flag does.
    ''' </summary>
    Public Overrides ReadOnly Property StoreForResend() As Boolean
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                StoreForResend = True
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Like StoreForResend, a fixed True for orders.
    ''' </summary>
    Public Overrides ReadOnly Property ReProcessPossibleDupes() As Boolean
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ReProcessPossibleDupes = True
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Joins MsgType, Account(), every leg symbol and the order ID with "-". For example, account
    ''' ACCT1, legs SPY and QQQ and order ID 42 give "D-ACCT1-SPY, QQQ-42".
    ''' </summary>
    Public Overrides Function UniquePossibleDupeKey() As String
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            Dim strSymbols As String = ""

            ' Symbol(n) is used, so option legs appear in their OSI form whenever Symbol builds
            ' one, and the key follows leg order, not sorted order.
            For n As Integer = 0 To Me.NumLegs - 1
                If n > 0 Then strSymbols &= ", "
                strSymbols &= Me.Symbol(n)
            Next


            UniquePossibleDupeKey = MsgType & "-" & Account() & "-" & strSymbols & "-" & Me.OrderID
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function

    Public Overrides ReadOnly Property LogInMainAccountFile() As Boolean
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                LogInMainAccountFile = True
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property LogForOATS() As Boolean
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                LogForOATS = True
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Prefixes the confirmation text with the account (field 1) and order ID (field 11), and
    ''' passes the result through ToStringBase.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ToString = Me.ToStringBase("Account: " & Me.GetField("1") & "; OrderID: " & Me.GetField("11") & ": " & Me.ToStringConfirm())
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function


    Public Overrides Function ToStringFixViewer(ByVal bVerbose As Boolean) As String
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' In verbose mode the order ID is put on a line of its own after the confirmation
            ' text.
            ToStringFixViewer = Me.ToStringBase(Me.ToStringConfirm() & TIIf(bVerbose, vbCrLf & Me.OrderID, ""))
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds readable text such as "BUY 100 shares of IBM, Limit at $10.00 DAY ARCA": one line per
    ''' leg, then order type, TIF and route.
    ''' </summary>
    Public Function ToStringConfirm() As String
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            Dim strMsg As String = ""
            Dim strOrderType As String
            Dim strTIF As String
            Dim strQty As String
            Dim strExecInstruction As String = ""
            Dim bHidden As Boolean

            ' Each branch of the Select below sets this value, so "???" is always replaced.
            strOrderType = "???"
            Select Case Me.GetField("40")
                Case "1" : strOrderType = "Market"
                ' Format "c" writes currency in the current culture. LimitPrice and StopPrice
                ' return 0 unless the order type carries that price, so the types listed here
                ' always have one.
                Case "2" : strOrderType = "Limit at " & Format(Me.LimitPrice, "c")
                Case "3" : strOrderType = "Stop at " & Format(Me.StopPrice, "c")
                Case "4" : strOrderType = "Stop " & Format(Me.StopPrice, "c") & " Limit " & Format(Me.LimitPrice, "c")
                Case "5" : strOrderType = "Market on Close"
                Case "B" : strOrderType = "Limit on Close at " & Format(Me.LimitPrice, "c")
                Case Else : strOrderType = "unknown (" & Me.GetField("40") & ")"
            End Select

            ' Codes outside 0-7 are shown as "unknown (code)" and are not rejected.
            Select Case Me.GetField("59")
                Case "0" : strTIF = "DAY"
                Case "1" : strTIF = "GTC"
                Case "2" : strTIF = "At the Opening"
                Case "3" : strTIF = "IOC"
                Case "4" : strTIF = "FOK"
                Case "5" : strTIF = "GT Crossing"
                Case "6" : strTIF = "GT Date"
                Case "7" : strTIF = "At the Closing"
                Case Else : strTIF = "unknown (" & Me.GetField("59") & ")"
            End Select

            For n As Integer = 0 To Me.NumLegs - 1
                ' Only "CS" legs are counted in shares; any other type, options included, is
                ' counted in contracts. A quantity of 1 or less, 0 included, takes the singular.
                If Me.SecurityType(n) = "CS" Then
                    strQty = IIf(Me.Quantity(n) > 1, "shares", "share")
                Else
                    strQty = IIf(Me.Quantity(n) > 1, "contracts", "contract")
                End If

                If n > 0 Then strMsg &= vbCrLf
                ' In a multi-leg order, Quantity(n) is already the total quantity multiplied by
                ' the leg ratio.
                strMsg &= Me.OrderDirection(n) & " " & Me.Quantity(n) & " " & strQty & " of " & Me.Symbol(n)
            Next
            ' The ", " separator is added only for single-leg orders; with multiple legs the order
            ' type follows the last leg line directly.
            If Not IsMultiLeg() Then
                strMsg &= ", "
            End If
            strMsg &= strOrderType & " " & strTIF & " " & Me.OrderRoute
            ToStringConfirm = strMsg
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Field 11, the same ID that CreateMsg writes from sOrderID.
    ''' </summary>
    Public ReadOnly Property OrderID() As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                OrderID = Me.GetField("11")
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    '*****************************************************************************************
    'NumLegs()
    '-- Return the number of legs in the order. This will be 1 unless the message is a
    '-- Multi-Leg order, in which case it will be 2 or more.
    '*****************************************************************************************
    Public ReadOnly Property NumLegs() As Integer
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Field 555 is written by the multi-leg CreateMsg as the symbol count; CInt raises
                ' a conversion error if the text is not numeric.
                NumLegs = CInt(Me.GetField("555", "1"))
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Default property, so Me(n) is the same as Symbol(n).
    ''' </summary>
    Default Public ReadOnly Property Symbol(ByVal nLeg As Integer) As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                Dim strSymbol As String

                ' Multi-leg orders read the leg symbol (600) by index; single-leg orders ignore
                ' nLeg and read field 55.
                If Me.IsMultiLeg() Then
                    strSymbol = Me.GetField("600", nLeg, "")
                Else
                    strSymbol = Me.GetField("55")
                End If
                ' A root shorter than 21 characters is made into an OSI symbol from this leg's
                ' call flag, expiration and strike; the strike is converted to Single first. A
                ' symbol of 21 or more characters is taken as already complete and returned
                ' unchanged.
                If Me.SecurityType(nLeg) = "OPT" AndAlso strSymbol.Length < 21 Then
                    Symbol = VTUtility80.modOptionsUtils.BuildOptionSymbolOSI(Me.OptCall(nLeg), strSymbol, Me.OptFutExpiration(nLeg), CSng(Me.OptStrikePrice(nLeg)))
                Else
                    Symbol = strSymbol
                End If
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ' build a sorted list of the leg symbols, separated by |
    Public ReadOnly Property MLegSymbol() As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                Dim aSymArray As List(Of String) = New List(Of String)
                Dim idx As Integer
                Dim mlegSym As String = ""

                ' Sorted insertion. BinarySearch returns the index of a match or the bitwise
                ' complement of the insertion point, and Xor -1 reverses that. For example,
                ' searching ["A","C"] for "B" gives -2, and -2 Xor -1 = 1, so "B" goes between
                ' them.
                For nLeg As Integer = 0 To NumLegs - 1
                    idx = aSymArray.BinarySearch(Me.Symbol(nLeg))
                    If idx < 0 Then idx = idx Xor -1  ' ~idx
                    ' A duplicate symbol is found at its existing index and inserted again there,
                    ' so repeated legs appear twice in the result.
                    aSymArray.Insert(idx, Me.Symbol(nLeg))
                Next

                ' With one leg the result is that symbol alone, with no "|".
                For nLeg As Integer = 0 To aSymArray.Count - 1
                    If nLeg > 0 Then mlegSym &= "|"
                    mlegSym &= aSymArray.Item(nLeg)
                Next
                Return mlegSym
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property MLegSecurityType() As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                Dim strSymbol As String = ""

                ' Gives "MLEG" for multi-leg orders; otherwise gives the single leg's security
                ' type.
                If Me.IsMultiLeg() Then
                    MLegSecurityType = "MLEG"
                Else
                    MLegSecurityType = Me.SecurityType(0)
                End If
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property MLegQuantity() As Integer
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' The raw field 38. The multi-leg CreateMsg always writes 38=1, so for those
                ' messages this is 1 and leg sizes come from the ratios.
                MLegQuantity = CInt(Me.GetField("38"))
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public Function MLegOrderDirection() As String
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' Reads only the order-level side, so it cannot tell BUY from COVER: the multi-leg
            ' CreateMsg writes 54=1 for both, and this returns "BUY".
            Dim strSide As String = Me.GetField("54")
            Select Case strSide
                Case "2" : MLegOrderDirection = "SELL"
                Case "5" : MLegOrderDirection = "SHORT"
                Case "1" : MLegOrderDirection = "BUY"
                Case Else : MLegOrderDirection = "Unknown_Order_Direction"
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function

    '97. SymbolRaw
    '------------
    '-- Very similar to the Symbol() property above, except that it will return
    '-- just the Root for Option messages, not the OSI Root. SymbolRaw() should be
    '-- used as a Key once the Account and SecurityType are also factored in.

    Public ReadOnly Property SymbolRaw(ByVal nLeg As Integer) As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Same field choice as Symbol, but without building an OSI symbol.
                If Me.IsMultiLeg() Then
                    SymbolRaw = Me.GetField("600", nLeg, "")
                Else
                    SymbolRaw = Me.GetField("55")
                End If
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public Function IsMultiLeg() As Boolean
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' The comparison ignores case, so "mleg" also counts as multi-leg.
            IsMultiLeg = (Me.GetField("167").ToUpper = "MLEG")
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function

    Public ReadOnly Property SecurityType(ByVal nLeg As Integer) As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' For a single-leg order nLeg is ignored and field 167 holds the type.
                If Me.IsMultiLeg() Then
                    SecurityType = Me.GetField("609", nLeg, "")
                Else
                    SecurityType = Me.GetField("167")
                End If
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property Country() As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                'This code assumes there is only one symbol in a Message
                Country = GetField("9755")
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Only the single-leg CreateMsg writes field 9756.
    ''' </summary>
    Public ReadOnly Property Exchange() As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                'This code assumes there is only one symbol in a Message
                Exchange = GetField("9756")
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property ClearingAccount() As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                Dim strClrAcct As String

                ' Neither CreateMsg overload writes field 440.
                strClrAcct = GetField("440")
                ClearingAccount = strClrAcct
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    'Return the order quantity for this leg. For all Single and some Multi-Leg messages
    'leg will have a value of 0 and for most Multi-Leg messages the leg will underlie
    '(relate to) a specific leg.
    Public ReadOnly Property Quantity(ByVal nLeg As Integer) As Integer
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                If Me.IsMultiLeg() Then

                    ' Leg quantity is the order quantity times the leg ratio (623). When a leg has
                    ' no ratio, "1" is passed as the default. For example, 38=5 and 623=2 give 10.
                    ' Since CreateMsg writes 38=1, a built message gives each leg its
                    ' anOrderQuantity value.
                    Quantity = CInt(Me.GetField("38")) * CInt(Me.GetField("623", nLeg, "1"))
                Else

                    Quantity = CInt(Me.GetField("38"))
                End If
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property OrderType() As Char
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Takes the first character of field 40, the code that LimitPrice, StopPrice and
                ' ToStringConfirm choose between.
                OrderType = CChar(Me.GetField("40"))
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property TIF() As Char
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' The first character of field 59, which ToStringConfirm shows as DAY, GTC and so
                ' on.
                TIF = CChar(Me.GetField("59"))
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property GoodTillDate() As Date
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' CreateMsg writes field 432 as yyyyMMdd, and only when the TIF is "6"; that
                ' format is tried first and culture-independent, and the IsDate/CDate fallback
                ' uses the current culture.
                Dim strDate As String = Me.GetField("432")
                Dim dParsed As Date
                ' Values that are neither yyyyMMdd nor accepted by IsDate return the default
                ' below rather than throwing.
                If Date.TryParseExact(strDate, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, dParsed) Then
                    GoodTillDate = dParsed
                ElseIf IsDate(strDate) Then
                    GoodTillDate = CDate(strDate)
                Else
                    GoodTillDate = #1/1/1970#
                End If
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property LimitPrice() As Double
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' The same order-type set (2, 4, B) that makes CreateMsg write field 44, so a
                ' price is read only when one was written.
                Select Case Me.OrderType
                    Case "2", "4", "B"
                        LimitPrice = CDbl(Me.GetField("44"))
                    Case Else
                        LimitPrice = 0
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property StopPrice() As Double
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Mirrors CreateMsg, which writes field 99 only for types 3 and 4; all other types
                ' give 0.
                Select Case Me.OrderType
                    Case "3", "4"
                        StopPrice = CDbl(Me.GetField("99"))
                    Case Else
                        StopPrice = 0
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property OrderRoute() As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Field 76, taken from sOrderRoute in CreateMsg and shown at the end of
                ' ToStringConfirm.
                OrderRoute = GetField("76")
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property UTCTransactionTime() As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Returned as the raw text CreateMsg wrote, in the form yyyyMMdd-HH:mm:ss.fff, and
                ' not parsed into a Date.
                UTCTransactionTime = GetField("60")
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    'Set if the leg is a Call, otherwise it is a Put.
    Public ReadOnly Property OptCall(ByVal nLeg As Integer) As Boolean
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                If Me.IsMultiLeg() Then
                    ' Only the exact text "1" means a call; "0", an empty value or any other text
                    ' gives False.
                    OptCall = (Me.GetField("613", nLeg, "") = "1")
                Else
                    OptCall = (Me.GetField("201") = "1")
                End If
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property OptStrikePrice(ByVal nLeg As Integer) As Double
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                Dim dStrike As Double = 0

                ' The inner Try catches every exception, so a missing or non-numeric strike gives
                ' 0 without logging; legs that are not OPT also give 0.
                Try
                    If Me.SecurityType(nLeg) = "OPT" Then
                        If Me.IsMultiLeg() Then
                            dStrike = CDbl(Me.GetField("612", nLeg, ""))
                        Else
                            dStrike = CDbl(Me.GetField("202"))
                        End If
                    End If
                Catch Ex As Exception

                End Try
                OptStrikePrice = dStrike
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property OptStrikePriceString(ByVal nLeg As Integer) As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                Dim sStrike As String = ""

                ' Raw strike text, as written with goUSCulture by CreateMsg; empty for legs that
                ' are not options.
                If Me.SecurityType(nLeg) = "OPT" Then
                    If Me.IsMultiLeg() Then
                        sStrike = Me.GetField("612", nLeg, "")
                    Else
                        sStrike = Me.GetField("202")
                    End If
                End If
                OptStrikePriceString = sStrike
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property OptFutExpiration(ByVal nLeg As Integer) As Date
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                Dim sExpiration As String
                Dim dExpiration As Date = #1/1/1970#

                ' Only OPT legs are parsed; any other type keeps the default set just above.
                If Me.SecurityType(nLeg) = "OPT" Then
                    If Me.IsMultiLeg() Then
                        sExpiration = Me.GetField("611", nLeg, "")
                    Else
                        ' The single-leg CreateMsg writes yyyyMM in field 200 and dd in field 205,
                        ' so joining them gives the same yyyyMMdd shape as the multi-leg field
                        ' 611.
                        sExpiration = Me.GetField("200") & Me.GetField("205")
                    End If

                    Try
                        ' Moves the yyyyMMdd parts into month/day/year order: characters 4-5, then
                        ' 6-7, then 0-3; CDate reads the result under the current culture. Text
                        ' shorter than 8 characters or an invalid date throws, and the empty Catch
                        ' keeps the default.
                        sExpiration = sExpiration.Substring(4, 2) & "/" & sExpiration.Substring(6, 2) & "/" & sExpiration.Substring(0, 4)
                        dExpiration = CDate(sExpiration)
                    Catch Ex As Exception

                    End Try
                End If
                OptFutExpiration = dExpiration
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gives the unparsed yyyyMMdd text behind OptFutExpiration, or empty for legs that are not
    ''' options.
    ''' </summary>
    Public ReadOnly Property OptFutExpirationString(ByVal nLeg As Integer) As String
        Get
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                Dim sExpiration As String = ""

                If Me.SecurityType(nLeg) = "OPT" Then
                    If Me.IsMultiLeg() Then
                        sExpiration = Me.GetField("611", nLeg, "")
                    Else
                        sExpiration = Me.GetField("200") & Me.GetField("205")
                    End If
                End If
                OptFutExpirationString = sExpiration
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public Function OrderDirection(ByVal nLeg As Integer) As String
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            Dim strSide As String
            Dim strSideQualifier As String

            ' Multi-leg orders read the per-leg side (624) and qualifier (564); single-leg orders
            ' read fields 54 and 77.
            If Me.IsMultiLeg() Then
                strSide = Me.GetField("624", nLeg, "")
                strSideQualifier = Me.GetField("564", nLeg, "")
            Else
                strSide = Me.GetField("54")
                strSideQualifier = Me.GetField("77")
            End If

            Select Case strSide
                Case "2" : OrderDirection = "SELL"
                Case "5" : OrderDirection = "SHORT"
                ' Side 1 gives "COVER" only when the qualifier is "C". This matches CreateMsg,
                ' which writes 54=1 with 77=O for BUY and 54=1 with 77=C for COVER, so both values
                ' come back as they were written.
                Case "1" : OrderDirection = If(strSideQualifier = "C", "COVER", "BUY")
                Case Else : OrderDirection = "Unknown_Order_Direction"

            End Select
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds the single-leg body. Side and qualifier are taken from sOrderDirection in any case;
    ''' fields 432, 44 and 99 depend on TIF and order type; option fields depend on sSecurityType;
    ''' 9140 and 18 depend on bHidden and sExecInstructions.
    ''' </summary>
    Public Shared Function CreateMsg(ByVal sCustomerAccount As String, ByVal sOrderID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sSecurityType As String, ByVal dOptFutExpiration As Date, ByVal bOptCall As Boolean, ByVal dOptStrikePrice As Double, ByVal nOrderQuantity As Integer, ByVal sOrderDirection As String, ByVal sOrderType As Char, ByVal sTIF As Char, ByVal dGoodTillDate As Date, ByVal dLimitPrice As Double, ByVal dStopPrice As Double, ByVal sOrderRoute As String, ByVal sExecInstructions As String, ByVal bHidden As Boolean, ByVal dUTCTransactionTime As Date) As String
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            Dim strSide As String = ""
            Dim sHeader As String
            Dim sTrailer As String

            ' Upper-cased first so the later "OPT" test accepts any casing.
            sSecurityType = sSecurityType.ToUpper
            ' An unrecognised direction is not rejected; it writes "?" for both side and
            ' qualifier, which OrderDirection later reads as "Unknown_Order_Direction".
            Select Case sOrderDirection.ToUpper
                Case "BUY" : strSide = "54=1" & Chr(1) & "77=O"
                Case "SELL" : strSide = "54=2" & Chr(1) & "77=C"
                Case "SHORT" : strSide = "54=5" & Chr(1) & "77=O"
                Case "COVER" : strSide = "54=1" & Chr(1) & "77=C"
                Case Else : strSide = "54=?" & Chr(1) & "77=?"
            End Select

            ' Z and Y replace both the order type and the caller's TIF. Going by ToStringConfirm's
            ' tables, Z becomes Market at the Opening and Y becomes Limit at the Opening.
            If sOrderType = "Z"c Then
                sOrderType = "1"c
                sTIF = "2"c

            ElseIf sOrderType = "Y"c Then
                sOrderType = "2"c
                sTIF = "2"c
            End If
            ' Each entry is either a field with its closing Chr(1) or an empty string. strSide
            ' already holds two fields joined by Chr(1), and the Chr(1) after it ends the second.
            ' Prices use goUSCulture, and option expiration is split into yyyyMM (200) and dd
            ' (205).
            Dim params() As String = {
                "9755=", sCountry, Chr(1), _
                "9756=", sExchange, Chr(1), _
                "1=", sCustomerAccount, Chr(1), _
                "11=", sOrderID, Chr(1), _
                "21=1", Chr(1), _
                "38=", CStr(nOrderQuantity), Chr(1), _
                "40=", sOrderType, Chr(1), _
                TIIf(sTIF = "6", "432=" & Format(dGoodTillDate, "yyyyMMdd") & Chr(1), ""), _
                TIIf(sOrderType = "2" OrElse sOrderType = "4" OrElse sOrderType = "B", "44=" & dLimitPrice.ToString(modConstants.goUSCulture) & Chr(1), ""), _
                TIIf(sOrderType = "3" OrElse sOrderType = "4", "99=" & dStopPrice.ToString(modConstants.goUSCulture) & Chr(1), ""), _
                strSide, Chr(1), _
                "55=", sSymbol, Chr(1), _
                "167=", sSecurityType.ToUpper, Chr(1), _
                TIIf(sSecurityType = "OPT", "200=" & Format(dOptFutExpiration, "yyyyMM") & Chr(1) & "201=" & TIIf(bOptCall, "1", "0") & Chr(1) & "202=" & dOptStrikePrice.ToString(modConstants.goUSCulture) & Chr(1) & "205=" & Format(dOptFutExpiration, "dd") & Chr(1), ""), _
                "59=", sTIF, Chr(1), _
                "60=", Format(dUTCTransactionTime, "yyyyMMdd-HH:mm:ss.fff"), Chr(1), _
                "76=", sOrderRoute, Chr(1), _
                "204=0", Chr(1), _
                TIIf(bHidden, "9140=Y" & Chr(1), ""), _
                TIIf(sExecInstructions.Length > 0, "18=" & sExecInstructions & Chr(1), "")}

            ' String.Concat joins the array in order with no separator of its own, so the Chr(1)
            ' entries alone keep the fields apart.
            CreateMsg = String.Concat(params)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds the multi-leg body: one order-level side, a leg block for each symbol, and 38=1, so
    ''' leg sizes come only from anOrderQuantity. Every per-leg array must be at least as long as
    ''' asSymbols, which sets the leg count.
    ''' </summary>
    Public Shared Function CreateMsg(ByVal sCustomerAccount As String, ByVal sOrderID As String, ByVal sSide As String, ByVal asSymbols() As String, ByVal sCountry As String, ByVal asSecurityType() As String, ByVal adOptFutExpiration() As Date, ByVal abOptCall() As Boolean, ByVal adOptStrikePrice() As Double, ByVal anOrderQuantity() As Integer, _
                                     ByVal asOrderDirection() As String, ByVal sOrderType As Char, ByVal sTIF As Char, ByVal dGoodTillDate As Date, ByVal dLimitPrice As Double, ByVal dStopPrice As Double, ByVal sOrderRoute As String, ByVal sExecInstructions As String, ByVal bHidden As Boolean, ByVal dUTCTransactionTime As Date) As String
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            Dim sLegs() As String
            Dim sSide1 As String
            Dim strMultiLegHeader As String = ""
            Dim nLegCount As Integer
            Dim nLeg As Integer
            Dim sMultiLegInstSide As String

            ' The order-level side has no qualifier field, and COVER is written as 54=1, the same
            ' as BUY.
            sSide1 = sSide.ToUpper
            Select Case sSide1
                Case "BUY" : sSide1 = "54=1"
                Case "SELL" : sSide1 = "54=2"
                Case "SHORT" : sSide1 = "54=5"
                Case "COVER" : sSide1 = "54=1"
                Case Else : sSide1 = "54=?"
            End Select

            ReDim sLegs(asSymbols.Length - 1)

            For nLeg = 0 To asSymbols.Length - 1
                ' Arrays pass by reference even when declared ByVal, so the caller's
                ' asSecurityType entries are upper-cased in place.
                asSecurityType(nLeg) = asSecurityType(nLeg).ToUpper
                ' Per-leg side and qualifier follow the same mapping as the single-leg overload,
                ' written to fields 624 and 564.
                Select Case asOrderDirection(nLeg).ToUpper
                    Case "BUY" : sLegs(nLeg) = "624=1" & Chr(1) & "564=O"
                    Case "SELL" : sLegs(nLeg) = "624=2" & Chr(1) & "564=C"
                    Case "SHORT" : sLegs(nLeg) = "624=5" & Chr(1) & "564=O"
                    Case "COVER" : sLegs(nLeg) = "624=1" & Chr(1) & "564=C"
                    Case Else : sLegs(nLeg) = "624=?" & Chr(1) & "564=?"
                End Select
            Next

            ' Same Z/Y rewrite as the single-leg overload, applied before the optional price
            ' fields are chosen.
            If sOrderType = "Z"c Then
                sOrderType = "1"c
                sTIF = "2"c

            ElseIf sOrderType = "Y"c Then
                sOrderType = "2"c
                sTIF = "2"c
            End If
            ' Starts the leg block with 167=MLEG and the leg count in 555, the values IsMultiLeg
            ' and NumLegs read.
            strMultiLegHeader = "167=MLEG" & Chr(1) & "555=" & asSymbols.Length & Chr(1)
            For nLeg = 0 To asSymbols.Length - 1
                ' For each leg, writes the symbol and type, then option expiration (yyyyMMdd),
                ' strike and call flag when the type is OPT, then the ratio, the side fields and
                ' the leg index in 654. The Chr(1) after sLegs(nLeg) ends its second field.
                strMultiLegHeader = strMultiLegHeader + "600=" & asSymbols(nLeg) & Chr(1) & "609=" & asSecurityType(nLeg).ToUpper & Chr(1) & TIIf(asSecurityType(nLeg) = "OPT", "611=" & Format(adOptFutExpiration(nLeg), "yyyyMMdd") & Chr(1) & "612=" & adOptStrikePrice(nLeg).ToString(modConstants.goUSCulture) & Chr(1) & "613=" & TIIf(abOptCall(nLeg), "1", "0") & Chr(1), "") & "623=" & anOrderQuantity(nLeg) & Chr(1) & sLegs(nLeg) & Chr(1) & "654=" & nLeg & Chr(1)
            Next nLeg

            ' Unlike the single-leg overload, there is no exchange field, and symbol and type go
            ' in the leg block after the route instead of in fields 55 and 167 of their own.
            Dim params() As String = {
                "9755=", sCountry, Chr(1), _
                "1=", sCustomerAccount, Chr(1), _
                "11=", sOrderID, Chr(1), _
                "21=1", Chr(1), _
                "38=1", Chr(1), _
                "40=", sOrderType, Chr(1), _
                TIIf(sTIF = "6", "432=" & Format(dGoodTillDate, "yyyyMMdd") & Chr(1), ""), _
                TIIf(sOrderType = "2" OrElse sOrderType = "4" OrElse sOrderType = "B", "44=" & dLimitPrice.ToString(modConstants.goUSCulture) & Chr(1), ""), _
                TIIf(sOrderType = "3" OrElse sOrderType = "4", "99=" & dStopPrice.ToString(modConstants.goUSCulture) & Chr(1), ""), _
                sSide1, Chr(1), _
                "59=", sTIF, Chr(1), _
                "60=", Format(dUTCTransactionTime, "yyyyMMdd-HH:mm:ss.fff"), Chr(1), _
                "76=", sOrderRoute, Chr(1), _
                "204=0", Chr(1), _
                strMultiLegHeader, _
                TIIf(bHidden, "9140=Y" & Chr(1), ""), _
                TIIf(sExecInstructions.Length > 0, "18=" & sExecInstructions & Chr(1), "")}

            ' Joined as in the single-leg overload; the leg block already carries its own
            ' separators.
            CreateMsg = String.Concat(params)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, strNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function
End Class
