Module modMain

    ''' <summary>
    ''' The program's security object, re-initialized by CReportingEngineLib. Its class (CSecurity)
    ''' stands in VTBrokerageEngine80, which builds on this library, so it is held late-bound; it
    ''' stays Nothing until some code assigns it.
    ''' </summary>
    Public goSecurity As Object

End Module
