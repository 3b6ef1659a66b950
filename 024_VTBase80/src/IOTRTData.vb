' Declares a per-symbol data object: real-time field values fetched by field id, load, reload,
' save and dispose calls, identity properties, and state and data providers per period. Each
' per-period member takes an enuPeriodicity and a Short compression, and three of them also have a
' parameterless counterpart.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

<Guid("7F165AEB-F976-4C85-9F14-EC9B8E90B516")> _
Public Interface IOTRTData

    ''' <summary>
    ''' AddFieldInterest returns an Integer per field; the GetRT getters return a field as a Date, a
    ''' String or a Double, so the caller picks the accessor that matches the field.
    ''' </summary>
    Function AddFieldInterest(ByVal nField As enuField) As Integer
    Function GetRTFieldDate(ByVal nField As enuField) As Date
    Function GetRTFieldString(ByVal nField As enuField) As String
    Function GetRTFieldDouble(ByVal nField As enuField) As Double
    Function GetRTStatistic(ByVal nField As enuField) As String
    Function GetRTStatisticEx(ByVal nField As enuChartField, ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short, ByVal bShort As Boolean) As String
    ''' <summary>
    ''' Returns the value as a Single and writes its time stamp through ByRef dTimeStamp.
    ''' </summary>
    Function GetEODSingle(ByVal nField As enuField, ByRef dTimeStamp As Date) As Single
    Sub LoadData(ByVal sPath As String, ByVal nSourceIndex As Short)
    Sub ReLoadData(ByVal bDelete As Boolean, ByVal bDownload As Boolean)
    Sub SaveData()
    ''' <summary>
    ''' Dispose is declared here directly rather than inherited from IDisposable, so a Using block
    ''' does not accept a variable of this type.
    ''' </summary>
    Sub Dispose()

#Region "<< Attributes that will be cross-referenced with the DBF Data File >>"
    Property Symbol() As String
    Property Name() As String
    Property Country() As String
    Property Exchange() As String
    Property ExchangeAll() As String
    Property SymbolType() As enuSymbolType
    Property Group() As String
    Property SymbolClass() As enuSymbolClass
    Property RelativeSymbol() As String
#End Region

#Region "<< Special fields that manage both an RT side and DBF side >>"
    Property AllSessions() As Boolean

#End Region

#Region "<< Properties used throughout Analysis >>"
#Region "<< For optimal processing >>"
    ReadOnly Property DataLoadDone() As Boolean
    ''' <summary>
    ''' DataLoadDonePC is the Default property, so data(periodicity, compression) reads it without
    ''' naming the property.
    ''' </summary>
    Default ReadOnly Property DataLoadDonePC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
#End Region
    ReadOnly Property InitialDataLoaded() As Boolean
    ReadOnly Property InitialDataLoadedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property DataOutdated() As Boolean
    ReadOnly Property DataOutdatedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property DP(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    ReadOnly Property TradePeriodPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
#End Region

    ReadOnly Property ReferenceCount() As Integer
End Interface
