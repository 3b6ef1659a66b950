' Performs HTTP work for the program: fetching a page as text, downloading files synchronously or
' asynchronously, reading a remote file's size with a HEAD request, and posting form data. A POST
' runs as a chain of asynchronous callbacks sharing one CRequestState: one writes the body, the
' next opens the response, and the last reads it chunk by chunk, while the calling thread blocks
' on moResetEvent and then pumps messages until msResponse stops being Nothing. msResponse is the
' shared completion signal, so "" means finished with no data. Cookies in moCookies ride along on
' every POST, and any caught network failure sets mbErrorsOccurred, which stays set until a caller
' clears ConnectionError.
Option Explicit On
Option Strict On

Imports System.Net
Imports System.Threading
Imports System.Web
Imports System.Text
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class CInet
   Implements IDisposable

   ''' <summary>
   ''' Raised only by PostData, on the calling thread, before each stage of a POST.
   ''' </summary>
   Public Event StatusUpdate(sMsg As String)

   Private moCookies As CookieContainer
   ''' <summary>
   ''' Nothing means a request is still pending; ReadURL and PostData poll this field until a
   ''' callback, the timeout handler or an error path assigns a string.
   ''' </summary>
   Private msResponse As String
   ''' <summary>
   ''' Kept in a field because SubmitRequestCallback receives only the request state and must build
   ''' the body from these pairs.
   ''' </summary>
   Private mcolParamValues As Specialized.NameValueCollection
   ''' <summary>
   ''' Reset at the start of each POST and set in the Finally of every callback, so PostData's
   ''' WaitOne returns after the first callback finishes, not necessarily after the whole response.
   ''' </summary>
   Private moResetEvent As ManualResetEvent
   ''' <summary>
   ''' Only ever set to True by the error paths here; a caller clears it through the ConnectionError
   ''' setter.
   ''' </summary>
   Private mbErrorsOccurred As Boolean
   Private mnTimeout As Integer          'Number of seconds for the web connection to time out.
   ''' <summary>
   ''' True sends url-encoded key=value pairs; False concatenates the raw values with no keys.
   ''' </summary>
   Private mbEncoding As Boolean

   '***********************************************************
   Private Class CRequestState
      ''' <summary>
      ''' Travels as AsyncState through BeginGetRequestStream, BeginGetResponse and each BeginRead,
      ''' so every callback finds the request, response, stream, buffer and text gathered so far.
      ''' </summary>
      Private Const BUFFER_SIZE As Integer = 1024

      ''' <summary>
      ''' Accumulates the response text as chunks arrive; ReadResponseCallback turns it into
      ''' msResponse at end of stream.
      ''' </summary>
      Private moRequestData As StringBuilder
      Private mabReadBuffer As Byte()
      Private moWebRequest As WebRequest
      Private moWebResponse As WebResponse
      Private moResponseStream As Stream

      '***********************************************************
      Public Sub New()
         ' An upper bound of 1024 gives 1025 bytes; reads ask for at most BUFFER_SIZE bytes, so
         ' the last byte is never filled.
         ReDim mabReadBuffer(BUFFER_SIZE)
         moRequestData = New StringBuilder("")
         moWebRequest = Nothing
         moResponseStream = Nothing
      End Sub


      '***********************************************************
      Public Property WebRequest As WebRequest
         Get
            Return moWebRequest
         End Get
         Set(value As WebRequest)
            moWebRequest = value
         End Set
      End Property


      '***********************************************************
      Public Property WebResponse As WebResponse
         Get
            Return moWebResponse
         End Get
         Set(value As WebResponse)
            moWebResponse = value
         End Set
      End Property


      '***********************************************************
      Public Property ResponseStream As Stream
         Get
            Return moResponseStream
         End Get
         Set(value As Stream)
            moResponseStream = value
         End Set
      End Property


      '***********************************************************
      Public Property ReadBuffer As Byte()
         Get
            Return mabReadBuffer
         End Get
         Set(value As Byte())
            mabReadBuffer = value
         End Set
      End Property


      '***********************************************************
      Public Property RequestData As StringBuilder
         Get
            Return moRequestData
         End Get
         Set(value As StringBuilder)
            moRequestData = value
         End Set
      End Property


      '***********************************************************
      Public ReadOnly Property BufferSize As Integer
         Get
            Return BUFFER_SIZE
         End Get
      End Property

      '***********************************************************
      Public ReadOnly Property Offset As Integer
         Get
            ' Each BeginRead fills the buffer from the start, which works because every chunk is
            ' appended to RequestData before the next read is posted.
            Return 0
         End Get
      End Property
   End Class

   '***********************************************************
   Public Sub New(nTimeout As Integer, bEncoding As Boolean)
      ' nTimeout is the ConnectionTimeout in seconds; bEncoding picks how PostData builds the body.
      mnTimeout = nTimeout
      mbEncoding = bEncoding
      moCookies = New CookieContainer()
      ' Starts unsignaled so WaitOne in PostData blocks until a callback sets it.
      moResetEvent = New ManualResetEvent(False)
   End Sub


   '***********************************************************
   Public Sub Dispose() Implements System.IDisposable.Dispose
      Dim sExceptionInfo As String = String.Empty
      Try
         ' Only references are dropped; callbacks check moResetEvent for Nothing, so one finishing
         ' after Dispose skips Set instead of failing.
         moCookies = Nothing
         moResetEvent = Nothing
         mcolParamValues = Nothing
         GC.SuppressFinalize(Me)
      Catch e As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
         modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
      End Try
   End Sub


   '***********************************************************
   Public Function ReadURL(sURL As String, ByRef bError As Boolean) As String
      Dim sExceptionInfo As String = String.Empty
      Try
         Dim oClient As New WebClient
         Dim dtStart As Date = Now
         Dim oError As Exception

         ' Cleared so the wait loop below ends only when DownloadStringAsyncCallback assigns a
         ' string.
         msResponse = Nothing
         AddHandler oClient.DownloadStringCompleted, AddressOf DownloadStringAsyncCallback
         Try
            oClient.DownloadStringAsync(New Uri(sURL))
            ' On a UI thread, WebClient raises its completed event through that thread's message
            ' queue, so DoEvents is what lets the callback run and end this loop.
            Do While IsNothing(msResponse)
               Application.DoEvents()
               Thread.Sleep(10)
               ' The limit is the global gnInternetTimeout in seconds, not mnTimeout; with 30,
               ' cancellation begins 30 s after dtStart and repeats each pass until the cancelled
               ' callback sets "".
               If TimeSpan.FromSeconds(gnInternetTimeout) < Now.Subtract(dtStart) Then
                  oClient.CancelAsync()
               End If
            Loop
            ' Remains False when the download failed or was cancelled, since those cases surface
            ' only as an empty result; True comes only from exceptions such as an invalid URI.
            bError = False
         Catch e As Exception
            oError = e      'To ensure the code after the catch block is always processed.
            bError = True
         End Try
         oClient.Dispose()
         RemoveHandler oClient.DownloadStringCompleted, AddressOf DownloadStringAsyncCallback
         ' If an exception stopped the start of the download, no callback assigned a value, so the
         ' result is normalized to "".
         If IsNothing(msResponse) Then
            msResponse = ""
         End If
         ReadURL = msResponse
      Catch e As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
         modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
      End Try
   End Function


   '***********************************************************
   Private Sub DownloadStringAsyncCallback(sender As Object, e As System.Net.DownloadStringCompletedEventArgs)
      Dim sExceptionInfo As String = String.Empty
      Try
         ' Cancelled and Error are checked before Result because reading Result rethrows in those
         ' cases. All failures become "", so callers cannot tell an empty page from a failed one.
         If e.Cancelled Then
            msResponse = ""
            Exit Sub
         End If
         If Not e.Error Is Nothing Then
            msResponse = ""
            Exit Sub
         End If
         If IsNothing(e.Result) Then
            msResponse = ""
         Else
            msResponse = e.Result
         End If
      Catch x As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
         modOTError.LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, True)
      End Try
   End Sub


   '***********************************************************
   Public Function PostData(sURL As String, colParamValues As Specialized.NameValueCollection) As String
      Dim sExceptionInfo As String = String.Empty
      Try
         Dim oRequest As HttpWebRequest
         Dim asyncWriter As IAsyncResult
         Dim asyncReader As IAsyncResult
         Dim oState As CRequestState
         Dim oURI As Uri

         Try
            'using an HttpWebRequest not a WebRequest since it's more generic & I need to set ContentType
            oURI = New Uri(sURL)
            oState = New CRequestState
            msResponse = Nothing
            ' Clears state left by a previous POST so WaitOne and the polling loop wait for this
            ' request's callbacks.
            moResetEvent.Reset()
            RaiseEvent StatusUpdate("Setting up Request.")
            mcolParamValues = colParamValues
            oRequest = CType(WebRequest.Create(oURI), HttpWebRequest)
            ' The shared container sends cookies the server set on earlier requests through this
            ' instance.
            oRequest.CookieContainer = moCookies
            oRequest.Method = "POST"
            oRequest.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)"
            oRequest.ContentType = "application/x-www-form-urlencoded"
            RaiseEvent StatusUpdate("Sending Request.")
            oState.WebRequest = oRequest
            'Start the Asynchronous send request. Pass the last known state...
            asyncWriter = oRequest.BeginGetRequestStream(New AsyncCallback(AddressOf SubmitRequestCallback), oState)
            RaiseEvent StatusUpdate("Updating Cookies.")
            ' Runs before the response is requested, so it sees only cookies already held for this
            ' URI.
            UpdateCookies(oURI, oRequest.CookieContainer.GetCookies(oURI))       'Collect the cookies from the server.
            RaiseEvent StatusUpdate("Receiving Response.")
            asyncReader = oRequest.BeginGetResponse(New AsyncCallback(AddressOf GetResponseCallback), oState)
            ' Calls ResponseTimeoutCallback once, either when the response completes or after
            ' mnTimeout seconds; with 30 the wait is 30,000 ms, after which the request is
            ' aborted.
            ThreadPool.RegisterWaitForSingleObject(asyncReader.AsyncWaitHandle, New WaitOrTimerCallback(AddressOf ResponseTimeoutCallback), oRequest, mnTimeout * 1000, True)
            ' May return as soon as the body has been written; the loop below then waits for the
            ' actual response text.
            moResetEvent.WaitOne()
            Do While IsNothing(msResponse)
               Application.DoEvents()
               Thread.Sleep(1)
            Loop
            If Not oState.WebResponse Is Nothing Then
               'You must close the previous instance of WebResponse or you will get nothing returned.
               'It throws an exception if you try and close Nothing
               oState.WebResponse.Close()
            End If
            RaiseEvent StatusUpdate("Response Received.")
            PostData = msResponse
         Catch e As Exception
            'Catch error due to 404 or connection failure; set Response to vbNullString. 
            'Otherwise, throw original exception & kill the routine.
            msResponse = ""
            mbErrorsOccurred = True
            PostData = ""
            ' WebExceptions such as a 404, a failed connection or an aborted request yield "" with
            ' the error flag set; anything else goes to the outer handler, which logs it only if
            ' the filter accepts it.
            If TypeOf e Is WebException Then
            Else
               Throw e
            End If
         End Try
      Catch e As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
         modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
      End Try
   End Function


   '***********************************************************
   Private Sub SubmitRequestCallback(oResult As IAsyncResult)
      Try
         Try
            Dim oState As CRequestState = CType(oResult.AsyncState, CRequestState)
            Dim oRequest As HttpWebRequest = CType(oState.WebRequest, HttpWebRequest)
            Dim oRequestStream As Stream

            'end the async call...
            oRequestStream = oRequest.EndGetRequestStream(oResult)
            Dim sData As String = ""
            If Not mcolParamValues Is Nothing Then
               If mbEncoding = True Then
                  ' The last pair gets no trailing "&"; keys a, b with values "x y", "1" give
                  ' "a=x+y&b=1".
                  For nLoop As Integer = 0 To mcolParamValues.Count - 1
                     If nLoop < (mcolParamValues.Count - 1) Then     'More parameters are to follow.
                        sData = sData & BuildParam(mcolParamValues.GetKey(nLoop), mcolParamValues(nLoop), False)
                     Else
                        sData = sData & BuildParam(mcolParamValues.GetKey(nLoop), mcolParamValues(nLoop), True)
                     End If
                  Next
               Else
                  For nLoop As Integer = 0 To mcolParamValues.Count - 1
                     ' Keys are ignored here, so the caller must supply values that already form
                     ' the body.
                     sData = sData & mcolParamValues(nLoop)
                  Next
               End If
            End If
            ' ASCII turns each character into one byte (non-ASCII becomes "?"), so sData.Length
            ' equals the byte count written below.
            Dim abData() As Byte = Encoding.ASCII.GetBytes(sData)
            'write the data to the request stream
            oRequestStream.Write(abData, 0, sData.Length)
            ' Closing the request stream finishes the body so the server can respond.
            oRequestStream.Close()
         Catch e As Exception
            'Catch error due to 404 or connection failure; set Response to vbNullString. 
            'Otherwise, throw original exception & kill the routine.
            msResponse = ""
            mbErrorsOccurred = True
            If TypeOf e Is WebException Then
            Else
               Throw e
            End If
         End Try
      Finally
         ' Set even on failure so PostData's WaitOne cannot block forever; the Nothing check
         ' covers a call after Dispose.
         If Not moResetEvent Is Nothing Then
            moResetEvent.Set()
         End If
      End Try
   End Sub


   '***********************************************************
   Private Sub GetResponseCallback(oResult As IAsyncResult)
      Try
         Dim oState As CRequestState = CType(oResult.AsyncState, CRequestState)
         Dim oRequest As HttpWebRequest = CType(oState.WebRequest, HttpWebRequest)
         Dim responseStream As Stream

         ' HttpWebRequest throws a WebException here for error statuses such as 404, which the
         ' handler below turns into an empty result.
         oState.WebResponse = CType(oRequest.EndGetResponse(oResult), HttpWebResponse)
         responseStream = oState.WebResponse.GetResponseStream()
         oState.ResponseStream = responseStream
         'reads the response stream into the state object
         'BeginRead starts an async request for the remaining data.
         'BeginRead returns immediately, and the aync request is handled on
         'another thread and will call ReadResponseCallback when complete.
         Dim asyncRead As IAsyncResult = responseStream.BeginRead(oState.ReadBuffer, 0, 1024, New AsyncCallback(AddressOf ReadResponseCallback), oState)
      Catch e As Exception
         'Catch error due to 404 or connection failure; set Response to vbNullString. 
         'Otherwise, throw original exception & kill the routine.
         msResponse = ""
         mbErrorsOccurred = True
         If TypeOf e Is WebException Then
         Else
            Throw e
         End If
      Finally
         ' Set on success or failure, releasing PostData's WaitOne once the response has been
         ' opened.
         If Not moResetEvent Is Nothing Then
            moResetEvent.Set()
         End If
      End Try
   End Sub


   '***********************************************************
   Private Sub ReadResponseCallback(oResult As IAsyncResult)
      Try
         Dim oState As CRequestState = CType(oResult.AsyncState, CRequestState)
         Dim responseStream As Stream = oState.ResponseStream
         ' EndRead returns 0 only at end of stream, which is what ends the read chain.
         Dim bytesRead As Int32 = responseStream.EndRead(oResult)
         If bytesRead > 0 Then
            ' Decoding each chunk separately is safe with ASCII because one byte is one character,
            ' so a chunk boundary never splits a character.
            oState.RequestData.Append(Encoding.ASCII.GetString(oState.ReadBuffer, 0, bytesRead))
            ' Return still runs the Finally below, so the event is set again after each chunk.
            Dim asyncRead As IAsyncResult = responseStream.BeginRead(oState.ReadBuffer, oState.Offset, oState.BufferSize, New AsyncCallback(AddressOf ReadResponseCallback), oState)
            Return
         Else
            ' An empty body is returned as "".
            If oState.RequestData.Length > 0 Then
               ' Assigning a non-Nothing value here is what ends PostData's polling loop.
               msResponse = oState.RequestData.ToString()
            Else
               msResponse = ""      'Flag the request as complete.
            End If
            'End the stream reading process
            responseStream.Close()
         End If
      Catch e As Exception
         'Catch error due to 404 or connection failure; set Response to vbNullString. 
         'Otherwise, throw original exception & kill the routine.
         msResponse = ""
         mbErrorsOccurred = True
         If TypeOf e Is WebException Then
         Else
            Throw e
         End If
      Finally
         ' The Nothing check covers a read that completes after Dispose.
         If Not moResetEvent Is Nothing Then
            moResetEvent.Set()
         End If
      End Try
   End Sub


   '***********************************************************
   Private Sub ResponseTimeoutCallback(oState As Object, bTimedOut As Boolean)
      ' False means the response finished before the timeout, so there is nothing to do.
      If bTimedOut Then
         Dim req As HttpWebRequest = CType(oState, HttpWebRequest)

         If req IsNot Nothing Then
            ' Set before Abort so PostData stops waiting; the aborted request makes pending
            ' callbacks hit a WebException, which also leaves "".
            msResponse = ""      'Flag the request as complete.
            req.Abort()
         End If
      End If
   End Sub


   '***********************************************************
   Private Function BuildParam(sParamName As String, sParamValue As String, bLast As Boolean) As String
      ' UrlEncode turns spaces into "+"; BuildParam("a", "x y", False) returns "a=x+y&".
      BuildParam = HttpUtility.UrlEncode(sParamName) & "=" & HttpUtility.UrlEncode(sParamValue) & CType(IIf(bLast = False, "&", ""), String)
   End Function


   '***********************************************************
   Public Sub ClearCookies()
      Dim sExceptionInfo As String = String.Empty
      Try
         ' A fresh container affects only later PostData calls; requests already sent keep the old
         ' one.
         moCookies = New CookieContainer()
      Catch e As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
         modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
      End Try
   End Sub


   '***********************************************************
   Private Sub UpdateCookies(oURI As Uri, colCookies As CookieCollection)
      Dim colNewCookies As CookieCollection
      Dim oCookie As Cookie

      ' Cookies are merged into the collection returned for this URI.
      colNewCookies = moCookies.GetCookies(oURI)
      For Each oCookie In colCookies
         colNewCookies.Add(oCookie)
      Next
   End Sub


   '***********************************************************
   Public Property ConnectionError As Boolean
      Get
         Dim sExceptionInfo As String = String.Empty
         Try
            ConnectionError = mbErrorsOccurred
         Catch e As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
         End Try
      End Get
      Set(value As Boolean)
         ' Lets a caller clear the error flag before starting a new request.
         mbErrorsOccurred = value
      End Set
   End Property

   '***********************************************************
   Public Property ConnectionTimeout As Integer
      Get
         Dim sExceptionInfo As String = String.Empty
         Try
            ConnectionTimeout = mnTimeout
         Catch e As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
         End Try
      End Get
      Set(value As Integer)
         ' Read by PostData when it registers its timeout wait; ReadURL, FileDownLoad and
         ' RemoteFileSize use other limits.
         mnTimeout = value
      End Set
   End Property


   '***********************************************************
   Public Function FileDownLoad(sFileURL As String, sLocalFile As String, ByRef bNotFound As Boolean) As Boolean
      Dim sExceptionInfo As String = String.Empty
      Try
         Dim oClient As New WebClient

         Try
            ' Blocks until the file is written or the download fails.
            oClient.DownloadFile(sFileURL, sLocalFile)
            FileDownLoad = True
         Catch e As Exception
            mbErrorsOccurred = True
            FileDownLoad = False
            ' Any WebException counts as not found, not only a 404; bNotFound is never set False
            ' here, so the caller must reset it first.
            If TypeOf e Is WebException Then
               bNotFound = True
            Else
               Throw e
            End If
         Finally
            oClient.Dispose()
         End Try
      Catch e As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
         modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
      End Try
   End Function


   '***********************************************************
   Public Function FileDownloadAsync(sFileURL As String, sLocalFile As String, oUserData As Object, oProgressDelegate As DownloadProgressChangedEventHandler,
                                     oCompletedDelegate As AsyncCompletedEventHandler) As WebClient
      Dim oClient As New WebClient

      Try
         ' Handlers are attached before the download starts so no progress or completion event is
         ' missed.
         AddHandler oClient.DownloadFileCompleted, oCompletedDelegate
         AddHandler oClient.DownloadProgressChanged, oProgressDelegate
         oClient.DownloadFileAsync(New Uri(sFileURL), sLocalFile, oUserData)
         ' The caller owns the returned client and can use it to cancel or dispose the download;
         ' this method does neither.
         FileDownloadAsync = oClient
      Catch ex As Exception
         mbErrorsOccurred = True
         ' Rethrows with the original stack after marking the error.
         Throw
      End Try
   End Function

   '***********************************************************
   Public Shared Function RemoteFileSize(sURL As String, nTimeout As Integer) As Long
      Dim sExceptionInfo As String = String.Empty
      Try
         Dim lngLength As Long = 0

         Dim objRequest As System.Net.WebRequest = System.Net.WebRequest.Create(sURL)
         objRequest.Method = "HEAD"                       'Do HEAD request. Only headers, no data.
         ' The timeout is nTimeout times 5000 ms, so 10 gives 50,000 ms.
         objRequest.Timeout = nTimeout * 5000
         Dim objResponse As System.Net.WebResponse = objRequest.GetResponse()
         Try
            ' A missing or non-numeric Content-Length makes TryParse fail, and the result is -1.
            If Long.TryParse(objResponse.Headers.Get("Content-Length"), lngLength) Then
               RemoteFileSize = lngLength
            Else
               RemoteFileSize = -1
            End If
         Finally
            ' Closed in Finally so the connection is released even if reading the header throws.
            objResponse.Close()
         End Try
      Catch e As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
         modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
      End Try
   End Function
End Class
