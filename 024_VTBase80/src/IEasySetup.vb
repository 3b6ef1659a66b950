' A named setup with a column list; TryGetColumn finds one by ordinal and returns it through the
' ByRef argument.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("F525BA5E-DE29-4B4A-AED4-F09C32FABFD1")> _
Public Interface IEasySetup

    ReadOnly Property Name() As String
    ReadOnly Property Columns() As IList(Of IEasySetupColumn)
    
    Function TryGetColumn(ByVal nOrdinal As Int32, ByRef oColumn As IEasySetupColumn) As Boolean

End Interface
