' Declares a real-time vendor connection: Initialize and Terminate, connection state per service,
' opening symbols to Integer handles, requesting data and fields per handle, mapping symbols to
' the vendor's form, and registering an IOTRealTimeClient sink. The Integer from OpenSymbol
' matches the handle type taken by RequestData, RequestFields, CloseSymbol and the client
' callbacks.
Imports System
Imports System.Runtime.InteropServices

<Guid("E71E8B5F-94A1-4D30-B37C-449C6332CAF8")> _
Public Interface IOTRealTimeV2
    ReadOnly Property VendorName() As String
    ''' <summary>
    ''' Connected is the Default property, so feed(service) reads it without naming the property.
    ''' </summary>
    Default ReadOnly Property Connected(ByVal nService As enuService) As Boolean
    Sub Initialize(ByVal sHost As String, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short)
    Sub Terminate()
    Function OpenSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
        ByVal nSymbolType As enuSymbolType, ByVal bUsePrePostMarketData As Boolean) As Integer
    Function RequestData(ByVal lSymbolHandle As Integer, _
                         ByVal dStartDatetime As Date, _
                         ByVal dEndDateTime As Date, _
                         ByVal nNumRecs As Integer, _
                         ByVal nPeriodicity As enuPeriodicity, _
                         ByVal nCompression As Short, _
                         ByVal nDownloadCompression As Short, _
                         ByVal bDownloadPrePostMarketData As Boolean) As Boolean
    Property RequestFields(ByVal lSymbolHandle As Integer) As Integer
    Sub CloseSymbol(ByVal lSymbolHandle As Integer)
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, _
                        ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
    ''' <summary>
    ''' Advise takes the client ByRef with an event mask and returns an Integer of the type Unadvise
    ''' takes as lCookie.
    ''' </summary>
    Function Advise(ByRef oRTClient As IOTRealTimeClient, _
                    ByVal lAdvEventMask As Integer) As Integer
    Sub Unadvise(ByVal lCookie As Integer)
    ReadOnly Property EnableFastNotify() As Boolean
End Interface
