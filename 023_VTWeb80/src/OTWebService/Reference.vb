' A SOAP client: the constructor takes the service address from an ini file, and each remote
' operation has a blocking method and a Begin/End pair that pack arguments into an Object array in
' parameter order and unpack the reply array. In each reply, slot 0 is the return value and later
' slots are the ByRef parameters in declaration order. The Url set at construction serves every
' call on the instance; each Begin call is finished by its matching End call with the returned
' IAsyncResult, where outputs and errors appear. Below the class, delegates and
' AsyncCompletedEventArgs subclasses expose a stored reply array's slots as typed properties.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace OTWebService
    
    ''' <summary>
    ''' The client of the web service: SOAP 1.1 (document/literal) over HTTP. Its address is the
    ''' setting [WebService] URL of web.ini in the program's folder. CWebComm makes the calls
    ''' through the Begin/End pairs; SoapHttpClientProtocol reads each call's message (names,
    ''' order and types of its parts, which parts come back) from the synchronous method of the
    ''' same name, so each call has one.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="OTWebServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class OTWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Appended directly to AppPath, so the leading backslash supplies the separator: with
        ''' AppPath C:\Prog the file read is C:\Prog\web.ini.
        ''' </summary>
        Private Const WEB_INI As String = "\web.ini"
        ''' <summary>
        ''' Section and key names read by the constructor; renaming either here makes existing
        ''' web.ini files yield the empty default from LoadStringFromIni, which leaves Url as the
        ''' base class set it.
        ''' </summary>
        Private Const INI_SECTION As String = "WebService"
        Private Const INI_ITEM_URL As String = "URL"
        
        ''' <summary>
        ''' MyBase.New must run first in a Visual Basic constructor, so the ini value is applied on
        ''' top of whatever the base constructor set; every later Invoke and BeginInvoke on this
        ''' instance posts to the resulting Url.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Without the setting (no web.ini) the client has no address: its calls fail and are logged.
            Dim sUrl As String = VCheck.CIni.LoadStringFromIni(VTUtility80.modAppUtils.AppPath & WEB_INI, INI_SECTION, INI_ITEM_URL, "")
            ' The empty default above is what an absent file, section or key yields, and the
            ' Length test maps that case to leaving Url untouched; any non-empty text, even a lone
            ' space, is taken as the address as read.
            If sUrl.Length > 0 Then Me.Url = sUrl
        End Sub
        
        ''' <summary>
        ''' Binds this method to its SOAPAction and the request and response namespaces. With
        ''' Literal use and Wrapped style the message wraps the parameters in an element named after
        ''' the method, each parameter becoming a child element named after it, so renaming the
        ''' method or a parameter changes what the server receives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckRegCodes", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckRegCodes(ByVal asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByRef abValid() As Boolean, ByVal sSiteKey As String) As Boolean
            ' Blocks until the reply arrives. The values must sit in the array in the same order
            ' as the parameters, because Invoke pairs them by position; abValid is included since
            ' a ByRef parameter is sent as input too. A server fault surfaces as SoapException and
            ' a transport failure as WebException, neither caught here.
            Dim results() As Object = Me.Invoke("CheckRegCodes", New Object() {asRegCodes, lCustNum, lComputerID, abValid, sSiteKey})
            ' Slot 1 is abValid because ByRef parameters follow the return value in declaration
            ' order; the caller's variable is replaced by the reply's array rather than filled in
            ' place, so an array the caller held from before is left unchanged.
            abValid = CType(results(1),Boolean())
            ' Slot 0, the operation's own Boolean result, is read after the output has been
            ' stored, so abValid is already updated whatever this value is.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Starts the call and returns at once. abValid is ByVal here because its reply value only
        ''' comes back through EndCheckRegCodes, yet the value given is still sent. The callback
        ''' runs when the reply is in, and asyncState returns as the AsyncState of the IAsyncResult.
        ''' </summary>
        Public Function BeginCheckRegCodes(ByVal asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The array lists the same five values in the same order as CheckRegCodes; a change to
            ' one list must be made to the other.
            Return Me.BeginInvoke("CheckRegCodes", New Object() {asRegCodes, lCustNum, lComputerID, abValid, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Takes the IAsyncResult from BeginCheckRegCodes on this instance, waits if the call is
        ''' still running and rethrows any failure of it; the slots are unpacked exactly as in
        ''' CheckRegCodes, so the two must change together.
        ''' </summary>
        Public Function EndCheckRegCodes(ByVal asyncResult As System.IAsyncResult, ByRef abValid() As Boolean) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            abValid = CType(results(1),Boolean())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same message rules as CheckRegCodes with one input fewer: there is no customer number,
        ''' so the computer ID is the second value sent and the site key the fourth.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckCDKeys", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckCDKeys(ByVal asCDKeys() As String, ByVal lComputerID As Integer, ByRef abValid() As Boolean, ByVal sSiteKey As String) As Boolean
            ' Pairs four values with the four parameters by position; the reply again holds the
            ' Boolean in slot 0 and abValid in slot 1.
            Dim results() As Object = Me.Invoke("CheckCDKeys", New Object() {asCDKeys, lComputerID, abValid, sSiteKey})
            ' As in CheckRegCodes, the caller's abValid is replaced by the reply's array before
            ' the Boolean is returned.
            abValid = CType(results(1),Boolean())
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginCheckCDKeys(ByVal asCDKeys() As String, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The abValid passed here is only sent; its replacement is handed back by
            ' EndCheckCDKeys.
            Return Me.BeginInvoke("CheckCDKeys", New Object() {asCDKeys, lComputerID, abValid, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Call it once for each BeginCheckCDKeys with the IAsyncResult that call returned; it
        ''' replaces the caller's abValid from slot 1 and returns slot 0.
        ''' </summary>
        Public Function EndCheckCDKeys(ByVal asyncResult As System.IAsyncResult, ByRef abValid() As Boolean) As Boolean
            ' Same slot 1 and slot 0 reads as CheckCDKeys, after any failure of the call has been
            ' rethrown.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            abValid = CType(results(1),Boolean())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Every parameter is ByVal, so the reply carries only the return value and slot 0 is the
        ''' one slot read.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DoSubscriptionCheck", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DoSubscriptionCheck(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sSiteKey As String) As Boolean
            ' Swapping two values in this array would send each under the other parameter's
            ' element name, since positions, not variable names, decide the pairing.
            Dim results() As Object = Me.Invoke("DoSubscriptionCheck", New Object() {sDalrizaID, sDalrizaPW, sCDKey, sSiteKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginDoSubscriptionCheck(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Hands back the IAsyncResult needed by EndDoSubscriptionCheck; nothing else
            ' identifies the call.
            Return Me.BeginInvoke("DoSubscriptionCheck", New Object() {sDalrizaID, sDalrizaPW, sCDKey, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' With no ByRef parameters the End method takes no output arguments and only reads slot 0.
        ''' </summary>
        Public Function EndDoSubscriptionCheck(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' EndInvoke returns the reply array, of which only slot 0 is read here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Three ByVal string inputs and one Boolean reply in slot 0; the method name is also the
        ''' operation name inside the attribute, the wrapper element and the Invoke call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HasBrokerageAgreement", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HasBrokerageAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String) As Boolean
            ' The name string must equal this method's own name, because the protocol looks up the
            ' method's attributes and parameter list by that name.
            Dim results() As Object = Me.Invoke("HasBrokerageAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey})
            ' The Boolean in slot 0 is the whole reply; an exception, not False, reports a call
            ' that failed to complete.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginHasBrokerageAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same three inputs in the same order as the synchronous form, then callback and
            ' state.
            Return Me.BeginInvoke("HasBrokerageAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey}, callback, asyncState)
        End Function
        
        Public Function EndHasBrokerageAgreement(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' Same single-slot read as the synchronous form, after any failure of the call has
            ' been rethrown.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same shape as HasBrokerageAgreement; only the operation name differs, in the SOAPAction,
        ''' the wrapper element and the Invoke string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HasOmniPilotAgreement", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HasOmniPilotAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String) As Boolean
            Dim results() As Object = Me.Invoke("HasOmniPilotAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginHasOmniPilotAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same three values in the same order as the synchronous method, then callback and
            ' state.
            Return Me.BeginInvoke("HasOmniPilotAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Waits for the matching Begin call to finish and rethrows its failure before reading slot
        ''' 0.
        ''' </summary>
        Public Function EndHasOmniPilotAgreement(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' EndInvoke returns the same reply layout the synchronous Invoke would, so slot 0
            ' again holds the Boolean.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The customer number goes first as an Integer element, followed by the two data strings
        ''' and the site key; the reply's Boolean is slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SetDataFeed", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetDataFeed(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sSiteKey As String) As Boolean
            Dim results() As Object = Me.Invoke("SetDataFeed", New Object() {nCustNum, sData1, sData2, sSiteKey})
            ' Slot 0 is the server's Boolean; an exception, not False, reports a failure to reach
            ' the server.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Same four values and order as SetDataFeed; the reply is read through EndSetDataFeed.
        ''' </summary>
        Public Function BeginSetDataFeed(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SetDataFeed", New Object() {nCustNum, sData1, sData2, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Waits for the call and rethrows its failure; otherwise returns the Boolean from slot 0.
        ''' </summary>
        Public Function EndSetDataFeed(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Thirteen ByVal strings and a Date return. The Invoke array below lists all thirteen in
        ''' this exact order, so inserting or moving a parameter means editing that array, the
        ''' BeginLoginUser array and its parameter list together.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LoginUser", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LoginUser(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sSiteKey As String) As Date
            ' Values are matched to parameters by position, so the site key stays last, after the
            ' misc string, in this array as in the parameter list.
            Dim results() As Object = Me.Invoke("LoginUser", New Object() {sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, sSiteKey})
            ' The SOAP layer deserializes the reply to the declared return type, so slot 0 already
            ' holds a Date and the conversion only unboxes it.
            Return CType(results(0),Date)
        End Function
        
        Public Function BeginLoginUser(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Thirteen values in the LoginUser order, then callback and state; these arrays must
            ' stay in step.
            Return Me.BeginInvoke("LoginUser", New Object() {sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The login Date reaches the caller only here; calling this before the reply is in blocks
        ''' until it arrives.
        ''' </summary>
        Public Function EndLoginUser(ByVal asyncResult As System.IAsyncResult) As Date
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same slot and conversion as LoginUser.
            Return CType(results(0),Date)
        End Function
        
        ''' <summary>
        ''' A Sub, so the reply has no value to read. nNumSymbols travels beside three Short arrays
        ''' and nothing here checks it against their lengths; a caller holding enum values must
        ''' convert each to Short, so an enum member whose value is 3 is sent as the Short 3.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LogoutUser", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub LogoutUser(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short, ByVal sSiteKey As String)
            ' The returned array is discarded; a fault still throws from Invoke, so returning
            ' normally means no fault came back.
            Me.Invoke("LogoutUser", New Object() {sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, sSiteKey})
        End Sub
        
        Public Function BeginLogoutUser(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same eight values in the same order as LogoutUser.
            Return Me.BeginInvoke("LogoutUser", New Object() {sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Has nothing to return but still waits for the call and rethrows its failure, so skipping
        ''' it leaves an asynchronous logout's errors unseen.
        ''' </summary>
        Public Sub EndLogoutUser(ByVal asyncResult As System.IAsyncResult)
            ' The reply array EndInvoke returns is discarded, as in LogoutUser.
            Me.EndInvoke(asyncResult)
        End Sub
        
        ''' <summary>
        ''' Both arrays are ByRef, so they are sent and then replaced from the reply: Integer return
        ''' in slot 0, asItems in slot 1, asValues in slot 2. sSiteKey is ByVal and has no reply
        ''' slot.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetOmniDataSettings", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetOmniDataSettings(ByRef asItems() As String, ByRef asValues() As String, ByVal sSiteKey As String) As Integer
            Dim results() As Object = Me.Invoke("GetOmniDataSettings", New Object() {asItems, asValues, sSiteKey})
            ' Slots follow the ByRef parameters' declaration order, so asItems, declared first, is
            ' slot 1.
            asItems = CType(results(1),String())
            ' asValues, declared second of the ByRef pair, is slot 2.
            asValues = CType(results(2),String())
            ' The Integer return is read after both arrays are stored, so the caller's arrays are
            ' replaced whatever number comes back.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The two arrays are only sent here; their replacements come back through
        ''' EndGetOmniDataSettings.
        ''' </summary>
        Public Function BeginGetOmniDataSettings(ByVal asItems() As String, ByVal asValues() As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same three values in the same order as the synchronous method.
            Return Me.BeginInvoke("GetOmniDataSettings", New Object() {asItems, asValues, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Unpacks the same three slots as GetOmniDataSettings after waiting for the call and
        ''' rethrowing any failure; a change in the reply layout must be made in both.
        ''' </summary>
        Public Function EndGetOmniDataSettings(ByVal asyncResult As System.IAsyncResult, ByRef asItems() As String, ByRef asValues() As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            asItems = CType(results(1),String())
            asValues = CType(results(2),String())
            ' Read after both arrays are stored, as in the synchronous form.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' dSinceDate and sSiteKey are input only; the date and six arrays in between are ByRef, so
        ''' all seven are sent and then replaced from reply slots 1 to 7, with the Integer return in
        ''' slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetOmniDataCorrections", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetOmniDataCorrections(ByVal dSinceDate As Date, ByRef dMostRecentPostedDate As Date, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As Short, ByRef asSymbol() As String, ByRef anPeriodicity() As Short, ByRef anCompression() As Short, ByVal sSiteKey As String) As Integer
            ' The nine values follow the parameter list exactly; dMostRecentPostedDate, being
            ' ByRef, is sent with the caller's current value as well as returned.
            Dim results() As Object = Me.Invoke("GetOmniDataCorrections", New Object() {dSinceDate, dMostRecentPostedDate, asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression, sSiteKey})
            ' Indices follow the declaration order of the ByRef parameters, so inserting a new
            ' ByRef parameter before any of these shifts every index below it by one.
            dMostRecentPostedDate = CType(results(1),Date)
            asCountry = CType(results(2),String())
            asExchange = CType(results(3),String())
            anSymbolType = CType(results(4),Short())
            asSymbol = CType(results(5),String())
            anPeriodicity = CType(results(6),Short())
            anCompression = CType(results(7),Short())
            ' The return value is read last; the seven outputs are assigned before it, whatever
            ' slot 0 holds.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' All seven outputs are ByVal here and are sent with their current values; the replies
        ''' arrive only through EndGetOmniDataCorrections.
        ''' </summary>
        Public Function BeginGetOmniDataCorrections(ByVal dSinceDate As Date, ByVal dMostRecentPostedDate As Date, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anSymbolType() As Short, ByVal asSymbol() As String, ByVal anPeriodicity() As Short, ByVal anCompression() As Short, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same nine values in the same order as GetOmniDataCorrections, then callback and
            ' state.
            Return Me.BeginInvoke("GetOmniDataCorrections", New Object() {dSinceDate, dMostRecentPostedDate, asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Assigns slots 1 to 7 to the seven ByRef arguments in the same order as
        ''' GetOmniDataCorrections, after waiting for the call and rethrowing any failure.
        ''' </summary>
        Public Function EndGetOmniDataCorrections(ByVal asyncResult As System.IAsyncResult, ByRef dMostRecentPostedDate As Date, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As Short, ByRef asSymbol() As String, ByRef anPeriodicity() As Short, ByRef anCompression() As Short) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dMostRecentPostedDate = CType(results(1),Date)
            asCountry = CType(results(2),String())
            asExchange = CType(results(3),String())
            anSymbolType = CType(results(4),Short())
            asSymbol = CType(results(5),String())
            anPeriodicity = CType(results(6),Short())
            anCompression = CType(results(7),Short())
            ' Read after the seven outputs, as in the synchronous form.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The customer number and the bAutomatic flag go as Integer and Boolean elements before
        ''' the site key; the reply's Boolean is slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SetTradeType", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetTradeType(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sSiteKey As String) As Boolean
            Dim results() As Object = Me.Invoke("SetTradeType", New Object() {nCustNum, bAutomatic, sSiteKey})
            ' One Boolean from slot 0; there are no ByRef outputs to unpack.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginSetTradeType(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same three values in the same order as SetTradeType.
            Return Me.BeginInvoke("SetTradeType", New Object() {nCustNum, bAutomatic, sSiteKey}, callback, asyncState)
        End Function
        
        Public Function EndSetTradeType(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Waits, rethrows any failure, then reads slot 0.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The order date leads, then the customer number and three strings, then the site key; the
        ''' Ex suffix is part of the operation name, so it appears in the attribute and in the
        ''' Invoke string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SetOrderExecutionByProductEx", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetOrderExecutionByProductEx(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sSiteKey As String) As Boolean
            ' Six values in parameter order; the Date travels as an XML date-time element.
            Dim results() As Object = Me.Invoke("SetOrderExecutionByProductEx", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sAccount, sSiteKey})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginSetOrderExecutionByProductEx(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Six values in the same order as the synchronous method, order date first.
            Return Me.BeginInvoke("SetOrderExecutionByProductEx", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sAccount, sSiteKey}, callback, asyncState)
        End Function
        
        Public Function EndSetOrderExecutionByProductEx(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Waits, rethrows any failure, then returns the Boolean from slot 0.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Nine ByVal inputs paired with parameters by position, so swapping sFrom and sTo in the
        ''' array below would send the sender address as the recipient and the recipient as the
        ''' sender.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SendEmail", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sSiteKey As String) As Boolean
            Dim results() As Object = Me.Invoke("SendEmail", New Object() {nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, sSiteKey})
            ' Slot 0 holds the reply's Boolean; the message fields themselves are not echoed back.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginSendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same nine values and order as SendEmail, then callback and state.
            Return Me.BeginInvoke("SendEmail", New Object() {nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, sSiteKey}, callback, asyncState)
        End Function
        
        Public Function EndSendEmail(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Two ByVal inputs lead, then five ByRef parameters that are sent and returned in slots 1
        ''' to 5, and the site key last, which has no reply slot; the Boolean return is slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetCustInfoEx", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCustInfoEx(ByVal sDalrizaID As String, ByVal sPassword As String, ByRef nCustNum As Integer, ByRef bGXTrader As Boolean, ByRef sDalrizaPW As String, ByRef sName As String, ByRef asCDKeys() As String, ByVal sSiteKey As String) As Boolean
            Dim results() As Object = Me.Invoke("GetCustInfoEx", New Object() {sDalrizaID, sPassword, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys, sSiteKey})
            ' Every output is assigned whatever slot 0 says, so a False return still overwrites
            ' the caller's nCustNum, name, keys and other outputs; test the return before using
            ' them.
            nCustNum = CType(results(1),Integer)
            bGXTrader = CType(results(2),Boolean)
            sDalrizaPW = CType(results(3),String)
            sName = CType(results(4),String)
            ' asCDKeys is slot 5, the last output; inserting a ByRef parameter before it would
            ' move this index.
            asCDKeys = CType(results(5),String())
            ' Read after all five outputs are stored.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The five outputs are ByVal here and only sent; EndGetCustInfoEx hands back their
        ''' replacements.
        ''' </summary>
        Public Function BeginGetCustInfoEx(ByVal sDalrizaID As String, ByVal sPassword As String, ByVal nCustNum As Integer, ByVal bGXTrader As Boolean, ByVal sDalrizaPW As String, ByVal sName As String, ByVal asCDKeys() As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Eight values in the GetCustInfoEx order, including the five outputs sent as inputs.
            Return Me.BeginInvoke("GetCustInfoEx", New Object() {sDalrizaID, sPassword, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys, sSiteKey}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Reads slots 1 to 5 in the same order as GetCustInfoEx; the two must change together.
        ''' </summary>
        Public Function EndGetCustInfoEx(ByVal asyncResult As System.IAsyncResult, ByRef nCustNum As Integer, ByRef bGXTrader As Boolean, ByRef sDalrizaPW As String, ByRef sName As String, ByRef asCDKeys() As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            nCustNum = CType(results(1),Integer)
            bGXTrader = CType(results(2),Boolean)
            sDalrizaPW = CType(results(3),String)
            sName = CType(results(4),String)
            ' The last output, slot 5, as in the synchronous form.
            asCDKeys = CType(results(5),String())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Returns an Integer in slot 0 and the item code array in slot 1; the array passed in is
        ''' also sent, since it is ByRef.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetRegList", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRegList(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef anItemCodes() As Integer, ByVal sSiteKey As String) As Integer
            ' The array goes third, in its parameter position, before the site key.
            Dim results() As Object = Me.Invoke("GetRegList", New Object() {sDalrizaID, sDalrizaPW, anItemCodes, sSiteKey})
            anItemCodes = CType(results(1),Integer())
            ' The Integer return is read after the array is replaced.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The array is only sent here; its replacement comes back through EndGetRegList.
        ''' </summary>
        Public Function BeginGetRegList(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal anItemCodes() As Integer, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetRegList", New Object() {sDalrizaID, sDalrizaPW, anItemCodes, sSiteKey}, callback, asyncState)
        End Function
        
        Public Function EndGetRegList(ByVal asyncResult As System.IAsyncResult, ByRef anItemCodes() As Integer) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            anItemCodes = CType(results(1),Integer())
            ' Same slots as GetRegList: 1 for the array, 0 for the return.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' All ByVal, so the reply holds only the Integer count in slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/NewMessageCount", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function NewMessageCount(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String) As Integer
            Dim results() As Object = Me.Invoke("NewMessageCount", New Object() {nCustNum, nMessageType, sSiteKey})
            ' The Integer count is the whole reply; there are no outputs.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginNewMessageCount(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same three values and order as NewMessageCount.
            Return Me.BeginInvoke("NewMessageCount", New Object() {nCustNum, nMessageType, sSiteKey}, callback, asyncState)
        End Function
        
        Public Function EndNewMessageCount(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Waits for the call and rethrows its failure before reading the count.
            Return CType(results(0),Integer)
        End Function

    End Class
    
    ''' <summary>
    ''' Handlers get CheckRegCodesCompletedEventArgs. Check e.Error and e.Cancelled first, because
    ''' every result property throws when either is set.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub CheckRegCodesCompletedEventHandler(ByVal sender As Object, ByVal e As CheckRegCodesCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CheckRegCodesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This array holds the raw values of the call. Each property below reads one fixed index:
        ''' slot 0 is Result and slot 1 is abValid. Changing an index makes that property return a
        ''' different value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly can build these arguments. The results array is
        ''' kept by reference.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stored as given, including Nothing, so a reply array without the expected slots
            ' shows up only when a property is read, not when the args are built.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' RaiseExceptionIfNecessary runs before the slot is read. If the call failed, it
                ' throws a TargetInvocationException that wraps Error. If the call was cancelled,
                ' it throws InvalidOperationException. Reading the slot first would turn those
                ' cases into cast or index errors, or into quiet default values.
                Me.RaiseExceptionIfNecessary
                ' Option Strict Off makes this a runtime conversion. A Nothing slot gives False
                ' instead of an error. A boxed value of another type is converted by the VB
                ' runtime, or raises InvalidCastException.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        Public ReadOnly Property abValid() As Boolean()
            Get
                Me.RaiseExceptionIfNecessary
                ' The stored array is returned as is and is not copied. A caller that changes its
                ' elements changes what every later read of abValid returns. A Nothing slot comes
                ' back as Nothing, not as an empty array.
                Return CType(Me.results(1),Boolean())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler shape for the CD key check; it differs from the CheckRegCodes delegate only in its
    ''' argument class, whose slots are laid out the same way.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub CheckCDKeysCompletedEventHandler(ByVal sender As Object, ByVal e As CheckCDKeysCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CheckCDKeysCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same slot layout as CheckRegCodesCompletedEventArgs: slot 0 is Result and slot 1 is
        ''' abValid.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The base constructor keeps Error, Cancelled and UserState, which
        ''' RaiseExceptionIfNecessary consults before any slot is read; the results array is stored
        ''' without any check of its length.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' When Error and Cancelled are both set, the Error is what gets thrown, because
                ' the base check tests Error first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        Public ReadOnly Property abValid() As Boolean()
            Get
                Me.RaiseExceptionIfNecessary
                ' This array is shared the same way: changes made by a caller show up on later
                ' reads.
                Return CType(Me.results(1),Boolean())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the subscription check, whose argument class exposes only Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub DoSubscriptionCheckCompletedEventHandler(ByVal sender As Object, ByVal e As DoSubscriptionCheckCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class DoSubscriptionCheckCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Only slot 0 is read here. Any further slots are ignored.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Even a Nothing results array does no harm while Error or Cancelled is set, because every
        ''' read goes through RaiseExceptionIfNecessary, which throws before the array is touched.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Nothing converts to False, so this reads False both for a reported False and for an
        ''' empty slot.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the brokerage check; its argument class has the single-slot shape of the
    ''' subscription check above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub HasBrokerageAgreementCompletedEventHandler(ByVal sender As Object, ByVal e As HasBrokerageAgreementCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class HasBrokerageAgreementCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' No check of the array happens here; an empty results array would make Result throw
        ''' IndexOutOfRangeException when read, not when built.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the second agreement check, laid out like the brokerage one above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub HasOmniPilotAgreementCompletedEventHandler(ByVal sender As Object, ByVal e As HasOmniPilotAgreementCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class HasOmniPilotAgreementCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Stores the three base values and the reply array; only Result reads the array.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' There is no result class. LogoutUser reports only Error, Cancelled and UserState through the
    ''' base AsyncCompletedEventArgs, so a handler has nothing to read beyond those.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub LogoutUserCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Handler for the message count call; its argument class returns an Integer rather than a
    ''' Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub NewMessageCountCompletedEventHandler(ByVal sender As Object, ByVal e As NewMessageCountCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class NewMessageCountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Builds the args from the base values and the reply array; Result is the one reader of
        ''' it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A count of 0 is a real result only when Error is Nothing and Cancelled is False. Reading
        ''' this property in any other case throws.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing slot converts to 0 here instead of raising an error.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the data feed call; Result is its one Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub SetDataFeedCompletedEventHandler(ByVal sender As Object, ByVal e As SetDataFeedCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetDataFeedCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept for Result, which reads slot 0 only after the failure check.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Like LogoutUser, SetOmniDataStatus completes with the base AsyncCompletedEventArgs and
    ''' carries no result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub SetOmniDataStatusCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Handler for the trade type call; its args class reads only slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub SetTradeTypeCompletedEventHandler(ByVal sender As Object, ByVal e As SetTradeTypeCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetTradeTypeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Same construction pattern as the other classes. Only slot 0 is ever read.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for an order-execution call; its args class has the same single-Boolean layout as
    ''' the by-product classes that follow.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub SetOrderExecutionCompletedEventHandler(ByVal sender As Object, ByVal e As SetOrderExecutionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetOrderExecutionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Base values first, then the reply array; Result reads slot 0 only.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the by-product order call; paired with the Ex handler below, which uses a class
    ''' of identical layout.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub SetOrderExecutionByProductCompletedEventHandler(ByVal sender As Object, ByVal e As SetOrderExecutionByProductCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetOrderExecutionByProductCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Only slot 0 is read. The Ex variant below has the same single-slot shape.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the Ex order call, the operation invoked as SetOrderExecutionByProductEx on the
    ''' client above; its result is one Boolean in slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub SetOrderExecutionByProductExCompletedEventHandler(ByVal sender As Object, ByVal e As SetOrderExecutionByProductExCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetOrderExecutionByProductExCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stored for Result; slot 0 is the only index read.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the position save call; its argument class reads one Boolean from slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub SavePositionCompletedEventHandler(ByVal sender As Object, ByVal e As SavePositionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SavePositionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Only slot 0 is read. SavePositionTransaction below has the same shape.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the position transaction call, with the same single-Boolean layout as the one
    ''' above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub SavePositionTransactionCompletedEventHandler(ByVal sender As Object, ByVal e As SavePositionTransactionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SavePositionTransactionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Base values first, then the reply array; Result is its one reader.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the shorter customer-info reply, whose four slots differ in layout from the Ex
    ''' reply further down.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub GetCustInfoCompletedEventHandler(ByVal sender As Object, ByVal e As GetCustInfoCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetCustInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Four-slot reply array, laid out differently from the Ex class below.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Slot order is Result, nCustNum, sName, asCDKeys, which means indices 0 to 3.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        Public ReadOnly Property nCustNum() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing slot converts to 0, so check Result before treating nCustNum as a
                ' valid number.
                Return CType(Me.results(1),Integer)
            End Get
        End Property
        
        ''' <summary>
        ''' Slot 2 here; a Nothing slot stays Nothing, so an absent name reads as Nothing rather
        ''' than an empty string.
        ''' </summary>
        Public ReadOnly Property sName() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),String)
            End Get
        End Property
        
        Public ReadOnly Property asCDKeys() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Unlike the scalar slots, an array slot of the wrong type is not converted
                ' element by element. CType raises InvalidCastException.
                Return CType(Me.results(3),String())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the Ex customer-info reply with six slots, the layout GetCustInfoEx unpacks on
    ''' the client.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub GetCustInfoExCompletedEventHandler(ByVal sender As Object, ByVal e As GetCustInfoExCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetCustInfoExCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Six-slot reply array in the order the Ex customer-info call unpacks its outputs.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Slot order is Result, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys, which means
        ''' indices 0 to 5.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        Public ReadOnly Property nCustNum() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 1 in both customer-info classes; only the properties after it move between
                ' them.
                Return CType(Me.results(1),Integer)
            End Get
        End Property
        
        Public ReadOnly Property bGXTrader() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 2 holds bGXTrader only in this class; in GetCustInfoCompletedEventArgs the
                ' same index is sName.
                Return CType(Me.results(2),Boolean)
            End Get
        End Property
        
        Public ReadOnly Property sDalrizaPW() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing slot stays Nothing. A non-string value is turned into text by the VB
                ' runtime; for example, a boxed Integer 5 becomes "5".
                Return CType(Me.results(3),String)
            End Get
        End Property
        
        ''' <summary>
        ''' sName is slot 4 here but slot 2 in GetCustInfoCompletedEventArgs. bGXTrader and
        ''' sDalrizaPW take slots 2 and 3, which moves sName and asCDKeys two places later. Code
        ''' that handles both classes cannot share indices.
        ''' </summary>
        Public ReadOnly Property sName() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(4),String)
            End Get
        End Property
        
        Public ReadOnly Property asCDKeys() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' This is slot 5 here but slot 3 in GetCustInfoCompletedEventArgs.
                Return CType(Me.results(5),String())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the registration list call; its args pair an Integer result with an Integer
    ''' array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub GetRegListCompletedEventHandler(ByVal sender As Object, ByVal e As GetRegListCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetRegListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept for the two properties below, slots 0 and 1.
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Result is an Integer here, not a Boolean like most of the neighbouring classes, so
        ''' success cannot be tested with a simple If.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
        
        Public ReadOnly Property anItemCodes() As Integer()
            Get
                Me.RaiseExceptionIfNecessary
                ' The array is returned by reference, and a Nothing slot returns Nothing, so test
                ' for Nothing before reading Length.
                Return CType(Me.results(1),Integer())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the club membership call; its argument class reads one Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub CurrentClubMemberCompletedEventHandler(ByVal sender As Object, ByVal e As CurrentClubMemberCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CurrentClubMemberCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept for Result, the only reader.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the email call; Result is one Boolean in slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub SendEmailCompletedEventHandler(ByVal sender As Object, ByVal e As SendEmailCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SendEmailCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the login call; its Result is the Date the login returned.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub LoginUserCompletedEventHandler(ByVal sender As Object, ByVal e As LoginUserCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class LoginUserCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array whose slot 0 is the login Date.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept for Result, which converts slot 0 to a Date.
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The result is a Date. A Nothing slot converts to Date.MinValue, #1/1/0001#, instead of
        ''' throwing.
        ''' </summary>
        Public ReadOnly Property Result() As Date
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Date)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the settings call; its args carry an Integer and two string arrays.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub GetOmniDataSettingsCompletedEventHandler(ByVal sender As Object, ByVal e As GetOmniDataSettingsCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetOmniDataSettingsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Slot order is Result, asItems, asValues, which means indices 0 to 2.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept for the three properties that follow, which read slots 0, 1 and 2.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 0 holds the Integer the synchronous GetOmniDataSettings returns.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
        
        ''' <summary>
        ''' asItems and asValues are separate arrays, and nothing here checks that their lengths
        ''' match. Compare Length before reading asItems(i) together with asValues(i).
        ''' </summary>
        Public ReadOnly Property asItems() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 1, directly after the Integer result.
                Return CType(Me.results(1),String())
            End Get
        End Property
        
        Public ReadOnly Property asValues() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 2, after asItems; read both from the same args object so they come from the
                ' same reply.
                Return CType(Me.results(2),String())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler for the corrections call; its args expose an Integer, a Date and six parallel
    ''' arrays, slots 0 to 7.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub GetOmniDataCorrectionsCompletedEventHandler(ByVal sender As Object, ByVal e As GetOmniDataCorrectionsCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetOmniDataCorrectionsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' One reply array for the whole corrections result; each property below reads a fixed
        ''' index from it.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept whole, so all eight properties read from one reply array.
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Result is an Integer, while the data arrives in the seven slots after it.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 0, the Integer the synchronous GetOmniDataCorrections returns.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
        
        Public ReadOnly Property dMostRecentPostedDate() As Date
            Get
                Me.RaiseExceptionIfNecessary
                ' As with LoginUser, a Nothing slot gives Date.MinValue here, so an empty value
                ' shows up as a very early date.
                Return CType(Me.results(1),Date)
            End Get
        End Property
        
        ''' <summary>
        ''' The six arrays in slots 2 to 7 match the fields of CDataCorrection. Correction i comes
        ''' from asCountry(i), asExchange(i), anSymbolType(i), asSymbol(i), anPeriodicity(i) and
        ''' anCompression(i). Nothing here checks that the arrays have equal Length, so compare
        ''' lengths before indexing across them.
        ''' </summary>
        Public ReadOnly Property asCountry() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 2, the first of the six arrays, directly after the date.
                Return CType(Me.results(2),String())
            End Get
        End Property
        
        Public ReadOnly Property asExchange() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 3, the second of the six arrays.
                Return CType(Me.results(3),String())
            End Get
        End Property
        
        ''' <summary>
        ''' These elements are Short, but CDataCorrection.SymbolType is VTBase80.enuSymbolType. Each
        ''' element needs an explicit conversion to the enum. A number with no matching member still
        ''' converts without an error.
        ''' </summary>
        Public ReadOnly Property anSymbolType() As Short()
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 4, the first of the two Short arrays.
                Return CType(Me.results(4),Short())
            End Get
        End Property
        
        Public ReadOnly Property asSymbol() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 5, between the two Short arrays of symbol types and periodicities.
                Return CType(Me.results(5),String())
            End Get
        End Property
        
        ''' <summary>
        ''' This is also Short, while CDataCorrection.Periodicity is VTBase80.enuPeriodicity, so the
        ''' same per-element conversion applies.
        ''' </summary>
        Public ReadOnly Property anPeriodicity() As Short()
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 6, the second Short array.
                Return CType(Me.results(6),Short())
            End Get
        End Property
        
        ''' <summary>
        ''' Compression is Short both here and in CDataCorrection, so it needs no conversion.
        ''' </summary>
        Public ReadOnly Property anCompression() As Short()
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 7 is the last; a reply array with fewer than eight slots makes this read
                ' throw IndexOutOfRangeException.
                Return CType(Me.results(7),Short())
            End Get
        End Property
    End Class
    
End Namespace
