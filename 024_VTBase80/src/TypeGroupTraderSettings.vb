' Carries group-trading settings across an interop boundary: two strings, integer counts, a voting
' method, a percentage and Boolean flags. VB structures default to sequential layout, so the
' native layout follows declaration order, and reordering or inserting a field shifts every later
' offset.
Option Strict On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
''' <summary>
''' IWorld fills this structure ByRef, one set per bETF value.
''' </summary>
<System.Runtime.InteropServices.Guid("700A6BEB-DF2F-4F18-BD3B-CC9E0D563B71")> _
Public Structure TypeGroupTraderSettings
    ''' <summary>
    ''' These strings marshal as length-prefixed COM BSTRs rather than raw character pointers.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Public sCalcField As String
    ''' <summary>
    ''' Dim fields in a Structure are Public, and these Integers marshal as plain 4-byte values
    ''' without attributes.
    ''' </summary>
    Dim nChartsPlotted As Integer
    Dim nTopCharts As Integer
    Dim nLoopBack As Integer
    Dim nVotingMethod As enuGroupVotingMethod
    Dim fPercentage As Single
    ''' <summary>
    ''' Each Bool flag marshals as a 4-byte Win32 BOOL.
    ''' </summary>
    <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bWeightedVoting As Boolean
    <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bAnalyzeAll As Boolean
    <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bUseNewAndReinforced As Boolean
    <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bPlotGroupChart As Boolean
    <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bFastPlotting As Boolean
    <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bPlotMainSymbolOnly As Boolean
    <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bRunStrategiesOnGroupSymbols As Boolean
End Structure
