Option Strict Off
Option Explicit On

''' <summary>
''' The data service's protocol: the modes a client logs on in, the commands of its messages
''' (CBinaryData.Type) and the versions client and server agree on.
''' </summary>
Public Module modCommDataFeed

    ''' <summary>The protocol version the client sends at logon (field 5).</summary>
    Public Const OMNIDATA_PROTOCOL_VERSION As Integer = 3
    ''' <summary>The OmniScan database version this library reads ([OmniScan] Version).</summary>
    Public ReadOnly OMNISCAN_VERSION As New Version(2, 0)

    Public Enum enuDataMode
        enuEODBatch = 1
        enuEODSymbol = 2
        enuOptions = 3
    End Enum

    ''' <summary>
    ''' A message's type. A reply carries its request's type, or enuErrorReply with the error code
    ''' (field 1) and text (field 2); enuSendPotentialDeadConnection is the keep-alive, whose
    ''' replies are skipped while a reply is awaited.
    ''' </summary>
    Public Enum enuDataCommand As Byte
        enuErrorReply = 1
        enuLogin = 2
        enuLogout = 3
        enuGetHistory = 4
        enuGetQuote = 5
        enuGetOptionChain = 6
        enuGetOptionableHistory = 7
        enuOSFileRetrieve = 8
        enuSendPotentialDeadConnection = 9
        enuDataUpdate = 10
        enuSubscriptionsUpdate = 11
        enuFileTransfer = 12
        enuMessageDisplayed = 13
    End Enum

End Module
