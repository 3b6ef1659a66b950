Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' A symbol as the OmniData files and databases key it: symbol, country, exchange and type, with
''' the class flags and the sector/group/sub-group the symbols database gives it.
''' </summary>
Public Structure TypeSymbol
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nType As enuSymbolType
    Public nClass As enuSymbolClass
    Public sName As String
    Public sSector As String
    Public sGroup As String
    Public sSubGroup As String

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
        Me.sSymbol = sSymbol
        Me.sCountry = sCountry
        Me.sExchange = sExchange
        Me.nType = nType
        sName = ""
        sSector = ""
        sGroup = ""
        sSubGroup = ""
    End Sub

    Public Sub FromOTSymbol(ByVal tSymbol As tSymbol)
        sSymbol = tSymbol.sSymbol
        sCountry = tSymbol.sCountry
        sExchange = tSymbol.sExchange
        nType = tSymbol.nSymbolType
        sName = tSymbol.sName
        sSector = tSymbol.sSector
        sGroup = tSymbol.sGroup
        sSubGroup = tSymbol.sSubGroup
    End Sub

    Public Function ToOTSymbol() As tSymbol
        Dim tRet As tSymbol
        tRet.sSymbol = sSymbol
        tRet.sCountry = sCountry
        tRet.sExchange = sExchange
        tRet.nSymbolType = nType
        tRet.sName = sName
        tRet.sSector = sSector
        tRet.sGroup = sGroup
        tRet.sSubGroup = sSubGroup
        Return tRet
    End Function

    ''' <summary>
    ''' The class flags of the symbols database's [Classification] text: letters G (parent group),
    ''' P (group parent), E (ETF) and O (optionable), in any order.
    ''' </summary>
    Public Shared Function SymbolClassEnum(ByVal sClass As String) As enuSymbolClass
        Dim nClass As enuSymbolClass = enuSymbolClass.knNA
        If sClass Is Nothing Then Return nClass
        For Each c As Char In sClass.ToUpperInvariant()
            Select Case c
                Case "G"c : nClass = nClass Or enuSymbolClass.knParentGroup
                Case "P"c : nClass = nClass Or enuSymbolClass.knGroupParent
                Case "E"c : nClass = nClass Or enuSymbolClass.enuETF
                Case "O"c : nClass = nClass Or enuSymbolClass.enuOptionable
            End Select
        Next
        Return nClass
    End Function
End Structure

''' <summary>
''' One bar's values. Stocks and the other price types use the prices; the optionable types use
''' the interest rate and the call and put implied-volatility statistics instead.
''' </summary>
Public Structure TypeQuote
    Public fOpen As Single
    Public fHigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVolume As Single
    Public fOpenInt As Single
    Public fIR As Single
    Public tIVCalls As TypeIVParams
    Public tIVPuts As TypeIVParams

    Public Sub SetQuote(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single)
        Me.fOpen = fOpen
        Me.fHigh = fHigh
        Me.fLow = fLow
        Me.fClose = fClose
        Me.fVolume = fVolume
    End Sub
End Structure

''' <summary>
''' A dated bar. Bars sort by date, which is how history files keep them.
''' </summary>
Public Structure TypeBar
    Implements IComparable

    Public dDate As Date
    Public tQuote As TypeQuote

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return dDate.CompareTo(DirectCast(obj, TypeBar).dDate)
    End Function

    ''' <summary>
    ''' The bar as a history file stores it: the date, then the prices, or for the optionable types
    ''' the rate and the call and put statistics (TypeIVParams' own layout).
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter, ByVal nPriceType As modNSDataStorage.enuPriceType)
        oWriter.Write(dDate.ToBinary())
        If nPriceType = modNSDataStorage.enuPriceType.enuOHLCV Then
            oWriter.Write(tQuote.fOpen)
            oWriter.Write(tQuote.fHigh)
            oWriter.Write(tQuote.fLow)
            oWriter.Write(tQuote.fClose)
            oWriter.Write(tQuote.fVolume)
            oWriter.Write(tQuote.fOpenInt)
        Else
            oWriter.Write(tQuote.fIR)
            tQuote.tIVCalls.ToBinary(oWriter, nPriceType)
            tQuote.tIVPuts.ToBinary(oWriter, nPriceType)
        End If
    End Sub

    Public Sub FromBinary(ByVal oReader As BinaryReader, ByVal nPriceType As modNSDataStorage.enuPriceType)
        dDate = Date.FromBinary(oReader.ReadInt64())
        If nPriceType = modNSDataStorage.enuPriceType.enuOHLCV Then
            tQuote.fOpen = oReader.ReadSingle()
            tQuote.fHigh = oReader.ReadSingle()
            tQuote.fLow = oReader.ReadSingle()
            tQuote.fClose = oReader.ReadSingle()
            tQuote.fVolume = oReader.ReadSingle()
            tQuote.fOpenInt = oReader.ReadSingle()
        Else
            tQuote.fIR = oReader.ReadSingle()
            tQuote.tIVCalls.FromBinary(oReader, nPriceType)
            tQuote.tIVPuts.FromBinary(oReader, nPriceType)
        End If
    End Sub
End Structure

''' <summary>
''' A data file of one kind and date in the update store (a daily quote, corrections, splits or
''' dividends file).
''' </summary>
Public Structure TypeFileInfo
    Public sFileName As String
    Public nFileType As modNSDataStorage.enuFileType
    Public dFileDate As Date
    Public dLastUpdated As Date
    Public bArchive As Boolean
End Structure

''' <summary>
''' What the symbols database knows of a symbol, and the dates of its history.
''' </summary>
Public Structure TypeHistoryInfo
    Public tSymbol As TypeSymbol
    Public dStartDate As Date
    Public dEndDate As Date
End Structure

''' <summary>
''' A fundamental field of the symbols database as the scans offer it: its column, its caption
''' and the values that split its range into percentiles.
''' </summary>
Public Structure TypeOmniField
    Public sAbbreviation As String
    Public sName As String
    Public sDescription As String
    Public adPointValues() As Double
End Structure

''' <summary>
''' The states the batch download reports to its status form and to listeners.
''' </summary>
Public Enum enuDownloadStatus
    enuMessage
    enuProgress
    enuLoginFailed
    enuInternetProblem
    enuError
    enuDone
End Enum

''' <summary>
''' The state of an asynchronous transfer from the distribution server.
''' </summary>
Public Enum enuTransferStatus
    enuDone
    enuTransfering
    enuCancelled
    enuFailed
End Enum

''' <summary>
''' What CopyDirectory does with a file that already exists at the target.
''' </summary>
Public Enum enuOverwriteMode
    Overwrite_Never
    Overwrite_IfNewer
    Overwrite_Always
End Enum

Public Delegate Sub DownloadStatusEventHandler(ByVal oSender As Object, ByVal nStatus As enuDownloadStatus, ByVal sMessage As String)
