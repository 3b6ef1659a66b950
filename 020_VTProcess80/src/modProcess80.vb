Option Strict Off
Option Explicit On
Imports VTBase80
Imports VTUtility80

''' <summary>
''' Helpers of the process library: the signal values the focus list and the charts show, strategy
''' names, and field copies of the symbol and profile databases.
''' </summary>
Public Module modProcess80

    ''' <summary>
    ''' A voted statistic's signal value beside the enuSignals values: a vote that triggered no
    ''' signal.
    ''' </summary>
    Public Enum eSignal
        NOSignal = 8
    End Enum

    ' The bits of a signal value that the focus list keeps: long, short and exit, pending,
    ' reinforcing and trading.
    Private Const SIGNAL_MASK As Integer = enuSignals.enuSignalsLong Or enuSignals.enuSignalsShort Or enuSignals.enuSignalsExit Or _
        enuSignals.enuSignalsReinforcingLong Or enuSignals.enuSignalsReinforcingShort Or enuSignals.enuSignalsPendingLong Or _
        enuSignals.enuSignalsPendingShort Or enuSignals.enuSignalsPendingExit Or enuSignals.enuSignalsTradingLong Or enuSignals.enuSignalsTradingShort

    ''' <summary>
    ''' The signal value the focus list stores for a voted signal: its signal bits, or -10 when the
    ''' vote has no signal (0, or a signal that was not triggered). The bars in the signal do not
    ''' change it.
    ''' </summary>
    Public Function MaskSignal(ByVal nSignal As Integer, ByVal nDaysInSig As Integer) As Integer
        Dim nMasked As Integer = nSignal And SIGNAL_MASK
        If nSignal = 0 OrElse nSignal = eSignal.NOSignal OrElse nMasked = 0 Then Return -10
        Return nMasked
    End Function

    ''' <summary>
    ''' The signal (VTVotingEngine80.enuSignal: buy 1, short 2, long re-entry &amp;H200, short
    ''' re-entry &amp;H400, reversal &amp;H400000, none 0) of a voted signal value. On the last bar the
    ''' vote's own signal counts (its order is not placed yet); on earlier bars only the executed
    ''' order does: a long or short entry, as re-entry or reversal when it was one.
    ''' </summary>
    Public Function ConvertSignalToSignalEnum(ByVal nSignal As Integer, ByVal bLastBar As Boolean) As Integer
        Const ENTER_LONG As Integer = &H10000, ENTER_SHORT As Integer = &H20000
        Const RE_ENTRY As Integer = &H200000, REVERSAL As Integer = &H400000
        Const REINFORCE_LONG As Integer = &H200, REINFORCE_SHORT As Integer = &H400

        If (nSignal And REVERSAL) <> 0 Then Return REVERSAL
        If (nSignal And ENTER_LONG) <> 0 Then Return IIf((nSignal And RE_ENTRY) <> 0, REINFORCE_LONG, 1)
        If (nSignal And ENTER_SHORT) <> 0 Then Return IIf((nSignal And RE_ENTRY) <> 0, REINFORCE_SHORT, 2)
        If bLastBar Then
            If (nSignal And 3) = 1 Then Return 1
            If (nSignal And 3) = 2 Then Return 2
            If (nSignal And REINFORCE_LONG) <> 0 Then Return REINFORCE_LONG
            If (nSignal And REINFORCE_SHORT) <> 0 Then Return REINFORCE_SHORT
        End If
        Return 0
    End Function

    ''' <summary>
    ''' A strategy's name as the strategy manager knows it: trimmed, without the block that gave the
    ''' signal ("strategy|block").
    ''' </summary>
    Public Sub CleanStrategyNameEx(ByRef sStrategy As String)
        If sStrategy Is Nothing Then
            sStrategy = ""
            Exit Sub
        End If
        Dim nBar As Integer = sStrategy.IndexOf("|"c)
        If nBar >= 0 Then sStrategy = sStrategy.Substring(0, nBar)
        sStrategy = sStrategy.Trim()
    End Sub

    ''' <summary>
    ''' Copies one field of the current record of rsFrom into the record being edited of rsTo.
    ''' </summary>
    Friend Sub DAOCopyField(ByVal rsTo As dao.Recordset, ByVal rsFrom As dao.Recordset, ByVal sFieldTo As String, ByVal sFieldFrom As String)
        rsTo.Fields(sFieldTo).Value = rsFrom.Fields(sFieldFrom).Value
    End Sub

    Friend Function DAOFieldExists(ByVal tDef As dao.TableDef, ByVal sField As String) As Boolean
        For Each f As dao.Field In tDef.Fields
            If String.Compare(f.Name, sField, StringComparison.OrdinalIgnoreCase) = 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Adds a column to a table of a database.
    ''' </summary>
    Friend Sub DAOCreateField(ByVal oDB As dao.Database, ByVal sTable As String, ByVal sField As String, ByVal nType As dao.DataTypeEnum, ByVal bRequired As Boolean, ByVal oDefaultValue As Object)
        Dim tDef As dao.TableDef = oDB.TableDefs(sTable)
        Dim oField As dao.Field = tDef.CreateField(sField, nType)
        oField.Required = bRequired
        If oDefaultValue IsNot Nothing Then oField.DefaultValue = oDefaultValue
        tDef.Fields.Append(oField)
    End Sub

    ''' <summary>
    ''' Tells the user of a problem: the status line shows it (and the log keeps it).
    ''' </summary>
    Friend Sub Report(ByVal sMessage As String)
        Log("[Report] " & sMessage)
        If goProcess IsNot Nothing Then goProcess.ProcessMajor = sMessage
    End Sub

End Module
