Imports System.Runtime.InteropServices

#Region "NS Interface Object Data Provider"
' This is the object that "allows access", but does not maintain the integrity or state of data
' records that represent a bar of data in time.  It does provide access to time frame data
' and end of day (-1 and -2 ) information without impacting the state or integrity of actual
' time frame data.
'
<Guid("C3526EE1-CB76-47EF-8342-B2DF46B0070F")> _
Public Interface INSDP

    ReadOnly Property Period() As IPeriod

#Region "Data Access"

    ' Read-only array of property values as stored in the DB file.
    ReadOnly Property ArrOpen() As Single()
    ''' <summary>
    ''' ReadOnly only stops the array reference being replaced. Its elements stay writable, so
    ''' callers should not modify them.
    ''' </summary>
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()

    ' Number of valid records (0 means no data).
    ReadOnly Property NumRec() As Integer

    ' Read-only property values as stored in the DB file.
    ReadOnly Property Open(ByVal lRec As Integer) As Single
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ''' <summary>
    ''' FindRecordByCloseDate searches on this value rather than on Date.
    ''' </summary>
    ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
    ' Read-only properties not directly held in the DB file for the current data record.
    ReadOnly Property ATR(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' ATREx lets the caller choose lPeriods; ATR offers no way to choose one.
    ''' </summary>
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single

#End Region

#Region "Modifying Time Frame Data"
    Function GetDP(ByVal nType As enuDPConfirmation, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short) As INSDP
    ''' <summary>
    ''' This adds a full symbol identity to GetDP's periodicity and compression, so it can
    ''' return data for a different instrument than this provider holds.
    ''' </summary>
    Function GetDPEx(ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short) As INSDP
    ' Similar to GetDP, but returns a different DP object
    Function GetDPExEx(ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short, _
                     ByVal bKeepReference As Boolean) As INSDP

    ' This function will return a record number that lies within 180 days prior, inclusive, to
    ' the dDate value specified.  A value of zero for the function is an error condition.
    Function FindRecordByDate(ByVal dDate As Date) As Integer

    ' Searches by CloseDate for a record between 180 days prior, inclusive.
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer

    ' Open Interest & Options
    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

    ''' <summary>
    ''' OptionData is settable, unlike the price properties, so option data can be attached to
    ''' an existing provider. SupportsOptions stays read-only.
    ''' </summary>
    Property OptionData() As IOptionable
    ReadOnly Property SupportsOptions() As Boolean

    ' Trade period for the current data in a specified periodicity
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC


#End Region

End Interface

#End Region
