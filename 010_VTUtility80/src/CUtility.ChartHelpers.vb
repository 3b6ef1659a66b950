''' <summary>
''' Helpers the chart core (039) calls as VTUtility80.CUtility: the name of a bad tick filter and
''' keeping a window above the others.
''' </summary>
Partial Public Class CUtility

    ''' <summary>
    ''' The name of a bad tick filter, as the log and the options show it.
    ''' </summary>
    Public Function BadTicksFilterString(ByVal nFilter As VTBase80.enuBadTicksFilter) As String
        Select Case nFilter
            Case VTBase80.enuBadTicksFilter.enuDefault
                Return "Filter bad ticks (aggressive, against the NBBO)"
            Case VTBase80.enuBadTicksFilter.enuOT2008
                Return "Filter bad ticks (2008 method)"
            Case VTBase80.enuBadTicksFilter.enuVT7
                Return "Filter bad ticks (VT7 method)"
            Case Else
                Return "Don't filter bad ticks"
        End Select
    End Function

    ''' <summary>
    ''' Keeps the window of hWnd above all other windows (bOnTop) or lets it go behind them again.
    ''' </summary>
    Public Shared Sub MakeWindowStayOnTop(ByVal hWnd As IntPtr, ByVal bOnTop As Boolean)
        Dim oForm As Form = TryCast(Control.FromHandle(hWnd), Form)
        If oForm IsNot Nothing Then oForm.TopMost = bOnTop
    End Sub

End Class

''' <summary>
''' Where the program's data comes from: end of day, delayed or real-time quotes.
''' </summary>
Public Enum SenSourceIDs
    enSourceEndOfDay = 0
    enSourceDelayed = 1
    enSourceRealTime = 2
End Enum
