Imports System.Runtime.InteropServices

<Guid("244E2A94-2A4A-4F56-8B4B-5D1583A4B340")> _
Public Interface INSChartMenuEvents

    ''' <summary>
    ''' Members take implicit values 0 through 7 in declared order. Inserting or reordering
    ''' entries changes the number a handler receives for each menu.
    ''' </summary>
    <Guid("C989D5BC-60D0-4B16-AF68-D68C7418D5E9")> _
    Enum enuChartRightClick
        enuChartRightClickMain
        enuChartRightClickTemplates
        enuChartRightClickTimeFrame
        enuChartRightClickSymbol
        enuChartRightClickSynchronization
        enuChartRightClickAutoScale
        enuChevronRightClick
        enuStopsRightClick
    End Enum

    ' The ChartControl will notify the container if the user right clicks in the menu area.
    ' We will have all the appropriate menus already present and built so it will be up to the container to
    ' determine if and when they should be displayed.
    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)

End Interface
