Imports System.Runtime.InteropServices
<Guid("AEC51091-288C-4A93-82CD-9C90FC21501D")> _
   Public Interface INSAnalyzeNotify
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Current and previous signals arrive together, each as a raw Integer and as enuSignals.
    ''' An implementer can spot a change without keeping history between calls.
    ''' </summary>
    Sub NotifyVote(ByVal sSymbol As String, _
                    ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType, _
                    ByVal nPeriodicity As enuPeriodicity, _
                    ByVal nCompression As Short, _
                    ByVal sProfile As String, _
                    ByVal sStrategy As String, _
                    ByVal nCurrentSignal As Integer, _
                    ByVal nCurrentAdv As Short, _
                    ByVal nPreviousSignal As Integer, _
                    ByVal nPreviousAdv As Short, _
                    ByVal nCurrentSignalOP As Integer, _
                    ByVal nPreviousSignalOP As Integer, _
                    ByVal nCurrentSignalEnum As enuSignals, _
                    ByVal nPrevSignalEnum As enuSignals)
    ' Notifies Vote objects of new signals.

    Sub NotifyPattern(ByVal sSymbol As String, _
                        ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType, _
                        ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByVal sProfile As String, _
                        ByRef tPatternInfo() As TypePatternInfo)

    Sub NotifyThrottle()
    ' Used to invoke additional windows throttling and/or message processing between symbol analyzations.
    ' Called by the AnalyzeUI object if implemented by the derived class.  This function may be called
    ' hundreds or thousands of times during an analysis.  Expect it and be ready for it.

End Interface
