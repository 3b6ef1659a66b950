Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTBase80.modGlobal
Imports VTBase80.modOTError
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Runtime.InteropServices

''' <summary>
''' Builds the brokerage reports. Each Generate method binds the caller's data set to a new Crystal
''' report, sets the report parameters, and hands it to CCrystalUtils.ShowReport, which views it or
''' prints it depending on bPrint. Exceptions are logged here only when FilterNativeException
''' accepts them; any others go on to the caller.
''' </summary>
Public Class CBrokerage
	
	' This is the name of the XSD schema used to populate the data set
	Private Const ACCOUNT_DATA_SCHEMA As String = "Brokerage_Accounts.xsd"
    Private Const POSITION_DATA_SCHEMA As String = "Brokerage_Positions.xsd"
    Private Const ORDER_DATA_SCHEMA As String = "Brokerage_Orders.xsd"
    Private Const TRANSACTION_DATA_SCHEMA As String = "Brokerage_Transactions.xsd"
    
    ' this is the dataset used to store stats data obtained from the database
    Private Const STATS_DS_SCHEMA_NAME As String = "Equity.xsd"
    Private Const STATS_DS_NAME As String = "Equity"
	
	' Titles
    Private Const ACCOUNT_TITLE As String = "Account Summary Report"
    Private Const OPEN_POSITION_TITLE As String = "Open Position Summary Report"
    Private Const CLOSED_POSITION_TITLE As String = "Closed Position Summary Report"
    Private Const OPEN_ORDER_TITLE As String = "Open Order Summary Report"
    Private Const TRANSACTION_TITLE As String = "Transaction Summary Report"
    Private Const SCHEDULE_D_TITLE As String = "Schedule D Report"
    
    ''' <summary>
    ''' Sent as the BROKER parameter of every report. It is read when each report is generated, so
    ''' set Brokerage first. Until then it is Nothing.
    ''' </summary>
    Private msBrokerage As String
    ''' <summary>
    ''' Created by GetEquityDataSchema and released by Dispose.
    ''' </summary>
    Private moStats As DataSet

    ''' <summary>
    ''' Calling this more than once is harmless, because moStats is set to Nothing and checked
    ''' before Dispose is called on it.
    ''' </summary>
    Public Sub Dispose()
        Dim sHistory As String = String.Empty

        Try

            If (Not moStats Is Nothing) Then
                moStats.Dispose()
            End If

            moStats = Nothing

            System.GC.SuppressFinalize(Me)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            ' sHistory is passed to the exception filter and is then added after the managed stack
            ' trace in the log entry.
            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' Replaces every table in the caller's data set with the tables defined in the account schema
    ''' file. If the data set is Nothing, nothing happens.
    ''' </summary>
    Public Sub GetAccountDataSchema(ByVal dsAccountData As DataSet)

        Dim sHistory As String = String.Empty

        Try

            'The passed in data set is empty
            If (dsAccountData Is Nothing) Then
                Exit Sub
            End If

            '' Clear is all tables for this data set; this includes any summary data tables
            dsAccountData.Tables.Clear()

            '' Now populate the data set with the schema from the XML file
            CCrystalUtils.SetFromXMLSchema(dsAccountData, ACCOUNT_DATA_SCHEMA)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' Same as GetAccountDataSchema, but uses the position schema. The open-position,
    ''' closed-position and Schedule D reports all use data shaped by this schema.
    ''' </summary>
    Public Sub GetPositionDataSchema(ByVal dsPositionData As DataSet)

        Dim sHistory As String = String.Empty

        Try

            'The passed in data set is empty
            If (dsPositionData Is Nothing) Then
                Exit Sub
            End If

            '' Clear is all tables for this data set; this includes any summary data tables
            dsPositionData.Tables.Clear()

            '' Now populate the data set with the schema from the XML file
            CCrystalUtils.SetFromXMLSchema(dsPositionData, POSITION_DATA_SCHEMA)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' Same as GetAccountDataSchema, but uses the order schema.
    ''' </summary>
    Public Sub GetOrderDataSchema(ByVal dsOrderData As DataSet)

        Dim sHistory As String = String.Empty

        Try

            'The passed in data set is empty
            If (dsOrderData Is Nothing) Then
                Exit Sub
            End If

            '' Clear is all tables for this data set; this includes any summary data tables
            dsOrderData.Tables.Clear()

            '' Now populate the data set with the schema from the XML file
            CCrystalUtils.SetFromXMLSchema(dsOrderData, ORDER_DATA_SCHEMA)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' Same as GetAccountDataSchema, but uses the transaction schema.
    ''' </summary>
    Public Sub GetTransactionDataSchema(ByVal dsTransactionData As DataSet)

        Dim sHistory As String = String.Empty

        Try

            'The passed in data set is empty
            If (dsTransactionData Is Nothing) Then
                Exit Sub
            End If

            '' Clear is all tables for this data set; this includes any summary data tables
            dsTransactionData.Tables.Clear()

            '' Now populate the data set with the schema from the XML file
            CCrystalUtils.SetFromXMLSchema(dsTransactionData, TRANSACTION_DATA_SCHEMA)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' Loads the equity schema into the caller's data set. Each call with a non-Nothing argument
    ''' also replaces moStats with a new, empty data set named "Equity".
    ''' </summary>
    Public Sub GetEquityDataSchema(ByVal dsEquityData As DataSet)

        Dim sHistory As String = String.Empty

        Try

            'The passed in data set is empty
            If (dsEquityData Is Nothing) Then
                Exit Sub
            End If

            ' Create and populate the data set
            moStats = New DataSet(STATS_DS_NAME)

            '' Clear is all tables for this data set; this includes any summary data tables
            dsEquityData.Tables.Clear()

            '' Now populate the data set with the schema from the XML file
            CCrystalUtils.SetFromXMLSchema(dsEquityData, STATS_DS_SCHEMA_NAME)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' The report is built fresh on every call, so no parameter values carry over from an earlier
    ''' report.
    ''' </summary>
    Public Sub GenerateAccountSummary(ByVal dsAccountData As DataSet, ByVal bPrint As Boolean)

        Dim sHistory As String = String.Empty

        Try

            ' Get report and View form instance
            Dim oReport As CReportBrokerageAccounts

            oReport = New CReportBrokerageAccounts

            'Call cleanup to flush the DS and create the needed fields in proper order
            CCrystalUtils.SetDataSources(oReport, dsAccountData)

            ' Set parameter values; must be in order as listed in the report
            oReport.SetParameterValue("REPORT_TITLE", ACCOUNT_TITLE)
            ' The names must match the parameter fields defined in the report.
            oReport.SetParameterValue("BROKER", msBrokerage)

            CCrystalUtils.ShowReport(oReport, enuReportTypes.enuPortfolioAccountSummary, ACCOUNT_TITLE, Nothing, bPrint, True)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' sAccountName is passed to the report unchanged as ACCOUNT_NAME.
    ''' </summary>
    Public Sub GenerateOpenPositionSummary(ByVal dsPositionData As DataSet, ByVal sAccountName As String, ByVal bPrint As Boolean)

        Dim sHistory As String = String.Empty

        Try

            ' Get report and View form instance
            Dim oReport As CReportBrokerageOpenPositions

            oReport = New CReportBrokerageOpenPositions

            'Call cleanup to flush the DS and create the needed fields in proper order
            CCrystalUtils.SetDataSources(oReport, dsPositionData)

            ' Set parameter values; must be in order as listed in the report
            oReport.SetParameterValue("REPORT_TITLE", OPEN_POSITION_TITLE)
            oReport.SetParameterValue("BROKER", msBrokerage)
            oReport.SetParameterValue("ACCOUNT_NAME", sAccountName)

            CCrystalUtils.ShowReport(oReport, enuReportTypes.enuPortfolioOpenPositions, OPEN_POSITION_TITLE, Nothing, bPrint, True)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' The begin and end dates are passed through without any check. A begin date later than the
    ''' end date is not rejected here.
    ''' </summary>
    Public Sub GenerateClosedPositionSummary(ByVal dsPositionData As DataSet, ByVal sAccountName As String, ByVal dBeginDate As Date, _
                                             ByVal dEndDate As Date, ByVal bPrint As Boolean)

        Dim sHistory As String = String.Empty

        Try

            ' Get report and View form instance
            Dim oReport As CReportBrokerageClosedPositions

            oReport = New CReportBrokerageClosedPositions

            'Call cleanup to flush the DS and create the needed fields in proper order
            CCrystalUtils.SetDataSources(oReport, dsPositionData)

            ' Set parameter values; must be in order as listed in the report
            oReport.SetParameterValue("REPORT_TITLE", CLOSED_POSITION_TITLE)
            oReport.SetParameterValue("BROKER", msBrokerage)
            oReport.SetParameterValue("ACCOUNT_NAME", sAccountName)
            oReport.SetParameterValue("BEGIN_DATE", dBeginDate)
            oReport.SetParameterValue("END_DATE", dEndDate)

            CCrystalUtils.ShowReport(oReport, enuReportTypes.enuPortfolioClosedPositions, CLOSED_POSITION_TITLE, Nothing, bPrint, True)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same binding and parameters as GenerateOpenPositionSummary, applied to order data.
    ''' </summary>
    Public Sub GenerateOpenOrdersSummary(ByVal dsOrderData As DataSet, ByVal sAccountName As String, ByVal bPrint As Boolean)

        Dim sHistory As String = String.Empty

        Try

            ' Get report and View form instance
            Dim oReport As CReportBrokerageOpenOrders

            oReport = New CReportBrokerageOpenOrders

            'Call cleanup to flush the DS and create the needed fields in proper order
            CCrystalUtils.SetDataSources(oReport, dsOrderData)

            ' Set parameter values; must be in order as listed in the report
            oReport.SetParameterValue("REPORT_TITLE", OPEN_ORDER_TITLE)
            oReport.SetParameterValue("BROKER", msBrokerage)
            oReport.SetParameterValue("ACCOUNT_NAME", sAccountName)

            CCrystalUtils.ShowReport(oReport, enuReportTypes.enuPortfolioClosedPositions, OPEN_ORDER_TITLE, Nothing, bPrint, True)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same parameters as GenerateClosedPositionSummary, applied to transaction data. The
    ''' dates are not validated.
    ''' </summary>
    Public Sub GenerateTransactionSummary(ByVal dsTransactionData As DataSet, ByVal sAccountName As String, ByVal dBeginDate As Date, _
                                          ByVal dEndDate As Date, ByVal bPrint As Boolean)

        Dim sHistory As String = String.Empty

        Try

            ' Get report and View form instance
            Dim oReport As CReportBrokerageTransactions

            oReport = New CReportBrokerageTransactions

            'Call cleanup to flush the DS and create the needed fields in proper order
            CCrystalUtils.SetDataSources(oReport, dsTransactionData)

            ' Set parameter values; must be in order as listed in the report
            oReport.SetParameterValue("REPORT_TITLE", TRANSACTION_TITLE)
            oReport.SetParameterValue("BROKER", msBrokerage)
            oReport.SetParameterValue("ACCOUNT_NAME", sAccountName)
            oReport.SetParameterValue("BEGIN_DATE", dBeginDate)
            oReport.SetParameterValue("END_DATE", dEndDate)

            CCrystalUtils.ShowReport(oReport, enuReportTypes.enuPortfolioTransactionHistory, TRANSACTION_TITLE, Nothing, bPrint, True)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' Uses the closed-position parameters, plus sType, which is passed unchanged as
    ''' SCHEDULED_TYPE.
    ''' </summary>
    Public Sub GenerateScheduleD(ByVal dsPositionData As DataSet, ByVal sAccountName As String, ByVal dBeginDate As Date, _
                                 ByVal dEndDate As Date, ByVal sType As String, ByVal bPrint As Boolean)

        Dim sHistory As String = String.Empty

        Try

            ' Get report and View form instance
            Dim oReport As CReportBrokerageScheduleD

            oReport = New CReportBrokerageScheduleD

            'Call cleanup to flush the DS and create the needed fields in proper order
            CCrystalUtils.SetDataSources(oReport, dsPositionData)

            ' Set parameter values; must be in order as listed in the report
            oReport.SetParameterValue("REPORT_TITLE", SCHEDULE_D_TITLE)
            oReport.SetParameterValue("BROKER", msBrokerage)
            oReport.SetParameterValue("ACCOUNT_NAME", sAccountName)
            oReport.SetParameterValue("BEGIN_DATE", dBeginDate)
            oReport.SetParameterValue("END_DATE", dEndDate)
            oReport.SetParameterValue("SCHEDULED_TYPE", sType)

            CCrystalUtils.ShowReport(oReport, enuReportTypes.enuPortfolioScheduleD, SCHEDULE_D_TITLE, Nothing, bPrint, True)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

        End Try

    End Sub

    ''' <summary>
    ''' The setter accepts Nothing. The value is stored as given and used by the next report
    ''' generated.
    ''' </summary>
    Public Property Brokerage() As String
        Get
            Dim sHistory As String = String.Empty

            Try

                Brokerage = msBrokerage

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHistory)

                LogError(ex, Err.Number, Err.Description, _
                         ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHistory, False)

            End Try

        End Get
        Set(ByVal Value As String)

            msBrokerage = Value

        End Set
    End Property

End Class
