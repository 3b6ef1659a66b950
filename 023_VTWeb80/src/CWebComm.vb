' Wraps an asynchronous OTWebService proxy so that each call blocks. A method starts the Begin
' call, polls it through WaitForResult while pumping window messages, and calls the matching End
' only if the request completed in time. A timed-out or failing call is logged and the method
' returns a fallback instead of throwing: True for the subscription and agreement checks, and the
' type's default (False, zero, Nothing or Date.MinValue) for the rest. The one proxy is created in
' the constructor, shared by every method and released by Dispose. CheckForNewMessages reads
' notification flags from an INI file, sums message counts per type and shows a notification form
' once per instance.
Option Strict On
Option Explicit On

Imports VTBase80
Imports VTBase80.modOTError
Imports VTBase80.modMain
Imports VTUtility80
Imports System.Windows.Forms

<Microsoft.VisualBasic.ComClass("68EEFFE0-C9BE-4536-B287-1E17F3786333", "FEE04884-39D7-4286-8D71-B3B6CE4562CE")> Public Class CWebComm
    Implements IDisposable

    ''' <summary>
    ''' INI section and keys holding the per-type notification switches read by CheckForNewMessages;
    ''' a missing key counts as True, so each notification is on unless turned off.
    ''' </summary>
    Private Const INI_SECTION_NOTIFICATIONS As String = "MessageCenterNotifications"
    Private Const INI_ITEM_NOTIFY_SUBSCRIPTIONS As String = "NotifyOfSubscriptions"
    Private Const INI_ITEM_NOTIFY_EDUCATION As String = "NotifyOfEducation"
    Private Const INI_ITEM_NOTIFY_OFFERS As String = "NotifyOfOffers"
    ''' <summary>
    ''' Message type codes sent to the service's new message count; only the administrative type has
    ''' no INI switch and is always queried.
    ''' </summary>
    Private Const MESSAGE_TYPE_OFFERS As Integer = 1
    Private Const MESSAGE_TYPE_SUBSCRIPTIONS As Integer = 2
    Private Const MESSAGE_TYPE_ADMINISTRATIVE As Integer = 3
    Private Const MESSAGE_TYPE_EDUCATION As Integer = 4

    ''' <summary>
    ''' Wait limits in seconds for WaitForResult; TIME_OUT_LONG is also reused as the 10 millisecond
    ''' sleep between polls.
    ''' </summary>
    Private Const TIME_OUT As Integer = 5
    Private Const TIME_OUT_LONG As Integer = 10

    ''' <summary>
    ''' Proxy shared by every call here; it exists from construction until Dispose and is never
    ''' replaced.
    ''' </summary>
    Private moOTWebService As VTWeb80.OTWebService.OTWebService
    ''' <summary>
    ''' Set only after a CheckForNewMessages pass finishes without an exception, so a failed pass is
    ''' retried on the next call while a successful one makes later calls return at once.
    ''' </summary>
    Private mbCheckedMessages As Boolean

    ''' <summary>
    ''' The web service client, at the address of the web settings (web.ini [WebService] URL).
    ''' </summary>
    Public Sub New()
        moOTWebService = New VTWeb80.OTWebService.OTWebService
    End Sub

    ''' <summary>
    ''' Releases the proxy. The exception filter decides which exceptions are caught here; those it
    ''' accepts are logged with the native stack text collected in sStackTrace, and any others leave
    ''' Dispose.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dim sStackTrace As String = String.Empty
        Try
            If Not moOTWebService Is Nothing Then
                moOTWebService.Dispose()
            End If
            GC.SuppressFinalize(Me)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sent with every request made here, just before the unused callback and state arguments.
    ''' </summary>
    Private Const OT_SITE_KEY As String = "YOUR_SITE_KEY"


    ''' <summary>
    ''' Waits a fixed 60 seconds, far longer than the other calls. abValid is filled by the End
    ''' call; on timeout or exception End is never called and the function falls through to False.
    ''' </summary>
    Public Function CheckRegCodes(ByRef asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByRef abValid() As Boolean) As Boolean

        Try
            'wait until web service has responded
            Dim result As IAsyncResult = moOTWebService.BeginCheckRegCodes(asRegCodes, lCustNum, lComputerID, abValid, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, System.TimeSpan.FromSeconds(60))
            If result.IsCompleted = True Then
                Return moOTWebService.EndCheckRegCodes(result, abValid)
            End If
        Catch ex As Exception
            LogException(ex, False)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as CheckRegCodes with a 10 second wait; a timeout or exception returns False,
    ''' and abValid is only filled by the End call.
    ''' </summary>
    Public Function CheckCDKeys(ByRef asCDKeys() As String, ByVal lComputerID As Integer, ByRef abValid() As Boolean) As Boolean
        Try
            Dim result As IAsyncResult = moOTWebService.BeginCheckCDKeys(asCDKeys, lComputerID, abValid, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT_LONG))
            If result.IsCompleted = True Then
                Return moOTWebService.EndCheckCDKeys(result, abValid)
            End If
        Catch ex As Exception
            LogException(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Fails open: a timeout after 5 seconds or any exception returns True, so the subscription
    ''' counts as valid when the service cannot answer; only a completed request can return False.
    ''' </summary>
    Public Function DoSubscriptionCheck(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String) As Boolean
        Try
            Dim result As IAsyncResult = moOTWebService.BeginDoSubscriptionCheck(sDalrizaID, sDalrizaPW, sCDKey, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                Return moOTWebService.EndDoSubscriptionCheck(result)
            Else
                Return True
            End If
        Catch ex As Exception
            LogException(ex, False)
            Return True
        End Try
    End Function


    ''' <summary>
    ''' Like DoSubscriptionCheck, an unanswered or failed request returns True, so only a completed
    ''' reply saying otherwise yields False.
    ''' </summary>
    Public Function HasBrokerageAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String) As Boolean
        Try
            Dim result As IAsyncResult = moOTWebService.BeginHasBrokerageAgreement(sDalrizaID, sDalrizaPW, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                Return moOTWebService.EndHasBrokerageAgreement(result)
            Else
                Return True
            End If
        Catch ex As Exception
            LogException(ex, False)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Same fallback as HasBrokerageAgreement: True unless the service completes and answers False.
    ''' </summary>
    Public Function HasOmniPilotAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String) As Boolean
        Try
            Dim result As IAsyncResult = moOTWebService.BeginHasOmniPilotAgreement(sDalrizaID, sDalrizaPW, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                Return moOTWebService.EndHasOmniPilotAgreement(result)
            Else
                Return True
            End If
        Catch ex As Exception
            LogException(ex, False)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns the service's answer when it completes within 5 seconds; otherwise the function ends
    ''' without Return and yields False.
    ''' </summary>
    Public Function SetDataFeed(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String) As Boolean
        Try
            Dim result As IAsyncResult = moOTWebService.BeginSetDataFeed(nCustNum, sData1, sData2, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                Return moOTWebService.EndSetDataFeed(result)
            End If
        Catch ex As Exception
            LogException(ex, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns the date the End call gives back. On timeout the result is Date.MinValue explicitly,
    ''' and after an exception the function falls through to the Date default, which is the same
    ''' value, so callers can test one sentinel.
    ''' </summary>
    Public Function LoginUser(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, _
               ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, _
               ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, _
               ByVal sMisc As String) As Date
        Try
            Dim result As IAsyncResult = moOTWebService.BeginLoginUser(sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                Return moOTWebService.EndLoginUser(result)
            Else
                Return Date.MinValue
            End If

        Catch ex As Exception
            LogException(ex, False)
        End Try
    End Function


    ''' <summary>
    ''' Waits up to 5 seconds for the logout to complete; the outcome is not reported to the caller,
    ''' and a timeout or failure is only logged.
    ''' </summary>
    Public Sub LogoutUser(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, _
                          ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short)

        Try
            Dim result As IAsyncResult = moOTWebService.BeginLogoutUser(sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                moOTWebService.EndLogoutUser(result)
            End If

        Catch ex As Exception
            LogException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the request times out or throws before the dictionary exists, and an
    ''' empty dictionary when the service reports zero entries.
    ''' </summary>
    Public Function GetOmniDataSettings() As System.Collections.Specialized.StringDictionary
        Dim oSettings As System.Collections.Specialized.StringDictionary = Nothing
        Try
            Dim oDataNames As String() = Nothing
            Dim oDataValues As String() = Nothing
            Dim nCount As Integer

            Dim result As IAsyncResult = moOTWebService.BeginGetOmniDataSettings(oDataNames, oDataValues, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                nCount = moOTWebService.EndGetOmniDataSettings(result, oDataNames, oDataValues)
                oSettings = New System.Collections.Specialized.StringDictionary
                ' nCount comes from the service, and both arrays are indexed up to nCount - 1.
                ' StringDictionary stores keys in lower case and Add throws on a repeated key, so
                ' names such as "Feed" and "feed" collide; the exception is logged and the entries
                ' added so far are returned, because oSettings is assigned before the loop.
                For nCnt As Integer = 0 To nCount - 1
                    oSettings.Add(oDataNames(nCnt), oDataValues(nCnt))
                Next nCnt
            End If
        Catch ex As Exception
            LogException(ex, False)
        End Try
        Return oSettings
    End Function

    Public Function GetOmniDataCorrections(ByVal dSinceDate As Date, ByRef dMostRecendPostedDate As Date) As System.Collections.Generic.List(Of CDataCorrection)
        Dim oCorrections As System.Collections.Generic.List(Of CDataCorrection) = Nothing
        ' The proxy's own Timeout is raised to 10000 for this request and restored in Finally, so
        ' later calls on the shared proxy keep their earlier value even if this one throws.
        Dim nTimeoutOriginal As Integer = moOTWebService.Timeout
        moOTWebService.Timeout = 10000

        Try


            ' Output arrays filled by the End call; they are parallel, with index i across all six
            ' describing one correction.
            Dim segments As String() = Nothing
            Dim symbols As String() = Nothing
            Dim types As Short() = Nothing
            Dim descriptions As String() = Nothing
            Dim periodicities As Short() = Nothing
            Dim compressions As Short() = Nothing

            Dim nCount As Integer

            Dim result As IAsyncResult = moOTWebService.BeginGetOmniDataCorrections(dSinceDate, dMostRecendPostedDate, segments, symbols, types, descriptions, periodicities, compressions, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT_LONG))
            If result.IsCompleted = True Then
                ' dMostRecendPostedDate is ByRef, so the caller receives the value set by End when
                ' the request completes.
                nCount = moOTWebService.EndGetOmniDataCorrections(result, dMostRecendPostedDate, segments, symbols, types, descriptions, periodicities, compressions)
                oCorrections = New System.Collections.Generic.List(Of CDataCorrection)(nCount)
                For i As Integer = 0 To nCount - 1
                    ' The Short codes are cast straight to enuSymbolType and enuPeriodicity, so a
                    ' code with no matching member still becomes an enum value. As with the
                    ' settings, an exception inside the loop leaves a partial list in
                    ' oCorrections, which is then returned.
                    oCorrections.Add(New CDataCorrection(segments(i), symbols(i), CType(types(i), enuSymbolType), descriptions(i), CType(periodicities(i), enuPeriodicity), compressions(i)))
                Next i
            End If
        Catch ex As Exception
            LogException(ex, False)
        Finally
            moOTWebService.Timeout = nTimeoutOriginal
        End Try
        Return oCorrections
    End Function

    ''' <summary>
    ''' Returns the service's result when it completes within 5 seconds, False otherwise.
    ''' </summary>
    Public Function SetTradeType(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean) As Boolean
        Try
            Dim result As IAsyncResult = moOTWebService.BeginSetTradeType(nCustNum, bAutomatic, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                Return moOTWebService.EndSetTradeType(result)
            End If
        Catch ex As Exception
            LogException(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Uses the by-product variant of the order execution call, inserting GetProductName() between
    ''' the broker and account; False on timeout or failure.
    ''' </summary>
    Public Function SetOrderExecution(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccount As String) As Boolean
        Try
            Dim result As IAsyncResult = moOTWebService.BeginSetOrderExecutionByProductEx(dOrderDate, nCustNum, sBroker, GetProductName(), sAccount, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                Return moOTWebService.EndSetOrderExecutionByProductEx(result)
            End If
        Catch ex As Exception
            LogException(ex, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns the service's result for the message; a 5 second timeout or an exception gives
    ''' False.
    ''' </summary>
    Public Function SendEMail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, _
                              ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean) As Boolean
        Try
            'wait until web service has responded
            Dim result As IAsyncResult = moOTWebService.BeginSendEmail(nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                Return moOTWebService.EndSendEmail(result)
            End If
        Catch ex As Exception
            LogException(ex, False)
        End Try
    End Function


    Public Function GetCustInfo(ByVal sDalrizaID As String, ByVal sPassword As String, ByRef nCustNum As Integer, ByRef bGXTrader As Boolean, _
                                  ByRef sDalrizaPW As String, ByRef sName As String, ByRef asCDKeys() As String, ByRef nNumKeys As Integer) As Boolean

        Try
            ' Resetting the outputs first means a timeout or failure leaves nNumKeys at 0 and
            ' asCDKeys an empty array rather than the caller's old contents; ReDim with an upper
            ' bound of -1 makes a zero-length array.
            nNumKeys = 0
            ReDim asCDKeys(-1)
            Dim result As IAsyncResult = moOTWebService.BeginGetCustInfoEx(sDalrizaID, sPassword, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                GetCustInfo = moOTWebService.EndGetCustInfoEx(result, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys)
                ' The key count is taken from the length of the array End returned rather than
                ' from a separate value.
                nNumKeys = asCDKeys.Length
            End If

        Catch ex As Exception
            LogException(ex, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the count End reports, with anItemCodes filled by End; 0 on timeout or failure.
    ''' </summary>
    Public Function GetRegList(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef anItemCodes() As Integer) As Integer

        Try
            Dim result As IAsyncResult = moOTWebService.BeginGetRegList(sDalrizaID, sDalrizaPW, anItemCodes, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted = True Then
                Return moOTWebService.EndGetRegList(result, anItemCodes)
            End If
        Catch ex As Exception
            LogException(ex, False)
        End Try

    End Function

    ''' <summary>Checks for new mail messages and displays a notification window if new messages exist.</summary>
    ''' <remarks>This function may be called from within the C# API assembly.  Because the web service implementation is shared, we have very
    ''' limited access through the web service assembly for calling back into the base classes for the COM or C# API code.  Given these
    ''' limitations, this function accepts everything as an argument and it returns nothing.  Consequently, this function has full 
    ''' responsibility to determine if the check should even occur on the current thread.  Note the C++ limitations on passing objects
    ''' through COM does not allow this function to return anything so the current result cannot be relayed back to the main thread.</remarks>
    Public Sub CheckForNewMessages(ByVal oSignalWatch As IOTSignalWatch, ByVal sOTINIPath As String, ByVal sBaseURL As String, ByVal nCustNum As Integer)
        ' Filled from the signal watch only when there are new messages, and used to place the
        ' notification next to the main window.
        Dim oParentWindow As IWindowInfo = Nothing
        Try
            ' A pass that completed earlier on this instance ends the sub at once.
            If mbCheckedMessages Then Exit Sub

            'Load ini values.
            ' Note, INI file fetching/writing is only allowed on the primary thread since it may use .NET API.
            ' As such, we must not try to update the INI values for this function.
            Dim ini As New CIni(sOTINIPath, "INI")
            Dim bShowSubscriptionNotification As Boolean = ini.LoadData(INI_SECTION_NOTIFICATIONS, INI_ITEM_NOTIFY_SUBSCRIPTIONS, True)
            Dim bShowOfferNotification As Boolean = ini.LoadData(INI_SECTION_NOTIFICATIONS, INI_ITEM_NOTIFY_OFFERS, True)
            Dim bShowEducationNotification As Boolean = ini.LoadData(INI_SECTION_NOTIFICATIONS, INI_ITEM_NOTIFY_EDUCATION, True)
            ini.Dispose()

            Dim nNumberOffers As Integer
            Dim nNumberEducation As Integer
            Dim nNumberSubscription As Integer
            Dim nNumberAdministrative As Integer
            Dim nNumberNewMessages As Integer
            Dim sNotificationURL As String

            ' The customer number is appended with no separator, so a base ending in "id=" and
            ' customer 12345 give a URL ending in "id=12345".
            sNotificationURL = sBaseURL & CStr(nCustNum)

            ' Each disabled type keeps its count at 0; each enabled type costs one service request
            ' of up to 5 seconds, so with all enabled up to four waits run in sequence.
            If bShowSubscriptionNotification Then
                nNumberSubscription = Me.NewMessageCount(nCustNum, MESSAGE_TYPE_SUBSCRIPTIONS)
            End If
            If bShowOfferNotification Then
                nNumberOffers = Me.NewMessageCount(nCustNum, MESSAGE_TYPE_OFFERS)
            End If
            If bShowEducationNotification Then
                nNumberEducation = Me.NewMessageCount(nCustNum, MESSAGE_TYPE_EDUCATION)
            End If
            ' Admin notifications always happen, don't permit deactivating them
            nNumberAdministrative = Me.NewMessageCount(nCustNum, MESSAGE_TYPE_ADMINISTRATIVE)
            ' Since NewMessageCount returns 0 on timeout or failure, an unreachable service yields
            ' a total of 0 and no window.
            nNumberNewMessages = nNumberSubscription + nNumberOffers + nNumberEducation + nNumberAdministrative
            'open the web page if there are new docs
            If (nNumberNewMessages > 0) Then
                ' The form receives the bottom edge (Top + Height) and right edge (Left + Width)
                ' of the main window, e.g. Top 100, Height 600, Left 50, Width 800 give 700 and
                ' 850. The counts are passed in the order subscription, administrative, education,
                ' offers.
                oSignalWatch.MainWindowDetails(oParentWindow)
                Dim oNotify As New frmMessageNotify
                oNotify.ShowNotification(oParentWindow.Top + oParentWindow.Height, oParentWindow.Left + oParentWindow.Width, nNumberSubscription, nNumberAdministrative, nNumberEducation, nNumberOffers, sNotificationURL)
            End If

            ' Reached only when no exception occurred, including when there were no new messages,
            ' so the check is not repeated on this instance.
            mbCheckedMessages = True
        Catch ex As Exception
            LogException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses a literal 5 second wait and returns 0 whenever the count cannot be obtained.
    ''' </summary>
    Private Function NewMessageCount(ByVal nCustNum As Integer, ByVal nMessageType As Integer) As Integer
        Try
            Dim result As IAsyncResult = moOTWebService.BeginNewMessageCount(nCustNum, nMessageType, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(5))
            If result.IsCompleted = True Then
                Return moOTWebService.EndNewMessageCount(result)
            End If
        Catch ex As Exception
            LogException(ex, False)
        End Try
        Return 0
    End Function

    ''' <summary>Provides relief for GUI until web service call completes</summary>
    ''' <remarks>This function will incur a timeout regardless of the work still being done by the OT web service code.</remarks>
    Private Function WaitForResult(ByVal oResult As System.IAsyncResult, ByVal nTimeout As System.TimeSpan) As Boolean
        ' Returns True on completion and False on timeout, though every caller ignores the value
        ' and tests IsCompleted itself. Any exception is rethrown to the caller's own handler.
        Try
            'wait until web service has responded
            Dim startTime As DateTime = DateTime.Now
            ' Completion is tested before the deadline, so a request that finishes just as time
            ' runs out still counts. The deadline test is elapsed greater than timeout: with 5
            ' seconds, a poll at 5.01 seconds returns False.
            While True
                ' If we've completed, we're done.
                If oResult.IsCompleted Then Return True

                ' If we've timed out, bail and log a message.
                If TimeSpan.Compare(nTimeout, DateTime.Now.Subtract(startTime)) < 0 Then
                    Log(String.Format("Timed out waiting for web service response."))
                    Return False
                End If

                ' Yield time to OS and others to give the web service an opportunity to progress.
                Threading.Thread.Sleep(TIME_OUT_LONG)

                ' Do not call Application.DoEvents since it is recursive and will run into race
                ' conditions if the browser is sent to another page (stack overflows).
                ' Otherwise, calling this DoEvents goes against the intent of the WaitForResult
                ' function (synchronizing such that later code does not execute).)
                If goProcess IsNot Nothing Then
                    ' In-process will call DoEvents for us.
                    goProcess.DoEvents(True)
                Else
                    ' Used only when goProcess is Nothing; either branch pumps messages on each
                    ' poll, so window events keep running while the caller waits.
                    Application.DoEvents()
                End If
            End While
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
