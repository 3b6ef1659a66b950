' Serializable, COM-visible holder for two SortedList collections, one for parameters and one for
' report data, each with its own getter and setter. Every accessor wraps its single assignment in
' a Try whose filter calls FilterNativeException to collect native stack text, and logs through
' LogError when that filter accepts the exception. After such a logged exception, a getter returns
' Nothing.
Imports System.Runtime.InteropServices

<Serializable()> _
<ComClass("BE1EC95F-523E-4FF6-BDB9-D386F3A5D229", "6DC36264-BC00-40B7-9F5E-6960F584D0BA")> _
Public Class CSFData
    ''' <summary>
    ''' Nothing until SetParameterData runs; afterwards it refers to the caller's own list, so
    ''' changes the caller makes later are visible here.
    ''' </summary>
    Private mcolParam As SortedList
    ''' <summary>
    ''' Nothing until SetReportData runs, and it refers to the caller's list in the same way.
    ''' </summary>
    Private mcolReportData As SortedList


    Public Function GetParameterData() As SortedList
        Dim sNativeStack As String = String.Empty

        Try
            GetParameterData = mcolParam
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    Public Sub SetParameterData(ByVal colParam As SortedList)
        Dim sNativeStack As String = String.Empty

        Try
            mcolParam = colParam
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Public Function GetReportData() As SortedList
        Dim sNativeStack As String = String.Empty

        Try
            GetReportData = mcolReportData
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Despite its name, colParam is stored as the report list, not the parameter list.
    ''' </summary>
    Public Sub SetReportData(ByVal colParam As SortedList)
        Dim sNativeStack As String = String.Empty

        Try
            mcolReportData = colParam
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

End Class
