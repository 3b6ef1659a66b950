''' <summary>
''' enuNoError is explicitly 0 and each later member adds one, so enuRTScanServerNotAvailable is 28.
''' Inserting or reordering members shifts every value after that point.
''' </summary>
Public Enum enuNSError
    enuNoError = 0
    enuNotInitialized
    enuUserAbort
    enuServerNotAvailable
    enuDistrServerNotAvailable
    enuHistServerNotAvailable
    enuServerBusy
    enuInvalidUserPassword
    enuInvalidCookie
    enuAccountViolation
    enuAccessDenied
    enuNotEntitled
    enuInvalidSymbol
    enuTooManySymbols
    enuTimeout
    enuWinSock
    enuOutOfMemory
    enuSystemException
    enuParsingError
    enuInvalidPC
    enuNoDataAvailable
    enuConfigError
    enuNotConnected
    enuBadData
    enuInvalidArgument
    enuServerDisconnect
    enuUnknown
    enuInternetError
    enuRTScanServerNotAvailable
End Enum
