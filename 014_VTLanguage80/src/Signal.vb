Option Explicit On

Imports VTBase80

''' <summary>
''' The signal context of a script run: the signals object, the trade's entry and exit records and
''' the voting engine's long and short scores. _modMain pushes one entry for each script run and
''' pops it afterwards; each thread has its own stack. Compiled scripts import this class, so
''' its public shared members read as plain names (EntryRecord, ExitRecord).
''' </summary>
<CLSCompliant(False)> _
Public Class Signal

  Private Structure TypeSignalData
    Public nScriptType As enumVBAScriptType
    Public oSignals As CSignalsBase
    Public nSigType As enuSignals
    Public nTradeEntryRec As Int32
    Public nTradeExitRec As Int32
    Public fTradeEntryValue As Single
    Public anLongScore As Int16()
    Public anShortScore As Int16()
  End Structure

  <ThreadStatic()> Private Shared mcolStack As Stack(Of TypeSignalData)

  Private Shared ReadOnly Property Current() As TypeSignalData
    Get
      Return mcolStack.Peek
    End Get
  End Property

  Friend Shared Sub PushSignalObject(ByVal nScriptType As enumVBAScriptType, ByVal oSignals As CSignalsBase, ByVal nSigType As enuSignals, ByVal nTradeEntryRec As Int32, ByVal nTradeExitRec As Int32, ByVal fTradeEntryValue As Single, ByVal anLongScore As Int16(), ByVal anShortScore As Int16())
    Dim tData As TypeSignalData
    tData.nScriptType = nScriptType
    tData.oSignals = oSignals
    tData.nSigType = nSigType
    tData.nTradeEntryRec = nTradeEntryRec
    tData.nTradeExitRec = nTradeExitRec
    tData.fTradeEntryValue = fTradeEntryValue
    tData.anLongScore = anLongScore
    tData.anShortScore = anShortScore

    If mcolStack Is Nothing Then mcolStack = New Stack(Of TypeSignalData)
    mcolStack.Push(tData)
  End Sub

  Friend Shared Sub PopSignalObject()
    mcolStack.Pop()
  End Sub

  ''' <summary>
  ''' The signals object of this thread's current script run.
  ''' </summary>
  Friend ReadOnly Property SignalObj() As CSignalsBase
    Get
      Return Current.oSignals
    End Get
  End Property

  ''' <summary>
  ''' The record the trade was entered on (-1 when the run has no trade).
  ''' </summary>
  Public Shared ReadOnly Property EntryRecord() As Int32
    Get
      Return Current.nTradeEntryRec
    End Get
  End Property

  ''' <summary>
  ''' The record the trade was left on (-1 when the run has no trade).
  ''' </summary>
  Public Shared ReadOnly Property ExitRecord() As Int32
    Get
      Return Current.nTradeExitRec
    End Get
  End Property

  ''' <summary>
  ''' The voting engine's long score on every bar; all 0 when the run was pushed without scores.
  ''' </summary>
  Friend Shared Function _LongAdvisor() As Single()
    Return ScoreSeries(Current.anLongScore)
  End Function

  Friend Shared Function _ShortAdvisor() As Single()
    Return ScoreSeries(Current.anShortScore)
  End Function

  Private Shared Function ScoreSeries(ByVal anScore As Int16()) As Single()
    If anScore Is Nothing Then Return New Single(SymbolData.NumRec - 1) {}
    Return Array.ConvertAll(anScore, Function(nScore As Int16) CSng(nScore))
  End Function

End Class
