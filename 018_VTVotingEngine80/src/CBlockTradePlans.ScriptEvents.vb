Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTReportingEngine80
Imports VTVBA80
Imports VTEditor80
Imports VTVotingEngineResource80
Imports VTIndicators80
Imports VTUtility80
Imports VTStops80
Imports VTGraphs80.modGraph
Imports VTGraphs80.DataPoints
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports VTLanguage80
Imports VTDataStoreAPI80
Imports VTGraphs80.VB
Imports VTGraphs80.DataPoints.OneDataPointB
Imports VTGraphs80.DataPoints.OneDataPointBLongShort
Imports VTGraphs80.DataPoints.OneDataPointBIndicators
Imports VTGraphs80.DataPoints.TwoDataPointsB
Imports VTGraphs80.DataPoints.TwoDataPointsALongShort
Imports C1.Win.C1TrueDBGrid
Imports VTIndicators80.Indicators
Imports Perceptrix.Perceptrix
Imports Perceptrix.Perceptrix.Evolution
Imports Perceptrix.Perceptrix.VariableParameter
Imports Perceptrix.Perceptrix.ValueEngine
Imports VTVotingEngine80.modOptimizationEngine
Imports System.Collections.Generic

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements ISerializable

    '**************************************************
    ' private member variables
    '**************************************************

    '**************************************************
    ' object references
    '**************************************************

    Private Enum enuSignalState As Integer
        None = 0
        InLong = 1
        PendingLong = 2
        PendingExitLong = 3
        ReEntryLong = 4
        InShort = 5
        PendingShort = 6
        PendingExitShort = 7
        ReEntryShort = 8
    End Enum

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            ' The catch filter fills sNativeErr while the exception is still being filtered,
            ' before the stack unwinds, so native exception details can be logged. Exceptions the
            ' filter rejects are not caught here and reach the caller.
            Dim sNativeErr As String = String.Empty

            Try

                VBAScriptNotifyPriority = enumNotifyPriority.Strategy

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErr) = True
                'This error handler determines if the error is a native exception and grabs stack trace info for logging purposes.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErr, False)
            End Try
        End Get
    End Property

    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)

        Dim sNativeErr As String = String.Empty

        Try

            ' Only deletions of strategy scripts refresh the trade plan collections. Deleted
            ' scripts of any other type are ignored.
            If nType = enumVBAScriptType.Strategy Then
                ' Without a strategy path there is nothing to refresh, so the call returns before
                ' the manager is used.
                If Me.msStrategyPath Is Nothing Then Exit Sub
                Me.moTradePlanMgr.UpdateSDKCollections()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErr) = True
            'This error handler determines if the error is a native exception and grabs stack trace info for logging purposes.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErr, False)
        End Try
    End Sub

    ''' <summary>
    ''' The two arrays arrive together for one batch of changes. The batch only needs to hold at
    ''' least one strategy script to trigger a single refresh.
    ''' </summary>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As VTBase80.enumVBAScriptType, ByRef asProgID() As String)

        Dim bStrategyChanged As Boolean
        Dim lIdx As Integer
        Dim sNativeErr As String = String.Empty

        Try

            ' The early exit skips the scan entirely, so an unset path ignores every change.
            If Me.msStrategyPath Is Nothing Then Exit Sub

            ' With an empty array the loop never runs and nothing is refreshed.
            For lIdx = 0 To anType.Length - 1
                If CInt(anType.GetValue(lIdx)) = enumVBAScriptType.Strategy Then
                    bStrategyChanged = True
                    ' One strategy entry decides the outcome, so the rest of the array is not
                    ' checked.
                    Exit For
                End If
            Next lIdx

            If bStrategyChanged = True Then
                ' Collections are refreshed once per batch, however many strategy scripts changed.
                moTradePlanMgr.UpdateSDKCollections()

                ' Stops can only be rebuilt once a template is loaded. Both the long and short
                ' plans are rebuilt so neither keeps stale script stops.
                If Not moTemplate Is Nothing Then
                    Me.PrepareVBAStops(moTemplate.LongPlan)
                    Me.PrepareVBAStops(moTemplate.ShortPlan)
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErr) = True
            'This error handler determines if the error is a native exception and grabs stack trace info for logging purposes.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErr, False)
        End Try
    End Sub

    Public Overrides Sub VBAScriptChangedFinalCall()
        Dim sNativeErr As String = String.Empty

        Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErr) = True
            'This error handler determines if the error is a native exception and grabs stack trace info for logging purposes.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErr, False)
        End Try
    End Sub

    ''' <summary>
    ''' Delegates were rebuilt after a compile. Only projects outside the listed four can affect
    ''' stop rules.
    ''' </summary>
    Public Overrides Sub DelegatesUpdated(ByVal nType As VTBase80.enuVBACompileProject)
        Dim sNativeErr As String = String.Empty

        Try

            Select Case nType
                Case VTBase80.enuVBACompileProject.Studies, VTBase80.enuVBACompileProject.AutomationScript, VTBase80.enuVBACompileProject.FitnessFunctions, VTBase80.enuVBACompileProject.ReportingScript
                    'nonactionable
                    Exit Sub
            End Select

            ' Unlike a script change, this path rebuilds stops without refreshing the trade plan
            ' collections.
            If Not moTemplate Is Nothing Then
                Me.PrepareVBAStops(moTemplate.LongPlan)
                Me.PrepareVBAStops(moTemplate.ShortPlan)
            End If


        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErr) = True
            'This error handler determines if the error is a native exception and grabs stack trace info for logging purposes.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErr, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the template targets options. If the filtered handler runs, no value
    ''' is returned and the result is False.
    ''' </summary>
    Public Overrides Function UsesOptions() As Boolean
        Dim sNativeErr As String = String.Empty

        Try
            If moTemplate Is Nothing Then Return False
            Return moTemplate.Target = VTBase80.ITradePlanTemplate.enuTemplateTarget.Opt

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErr) = True
            'This error handler determines if the error is a native exception and grabs stack trace info for logging purposes.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErr, False)
        End Try
    End Function

End Class
