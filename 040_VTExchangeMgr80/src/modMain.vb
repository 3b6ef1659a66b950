''' <summary>
''' The exchange manager's globals.
''' </summary>
Module modMain

    ''' <summary>
    ''' The settings database that InitError names: the exchanges and their holidays are kept in
    ''' its tables (CExchangeMgr).
    ''' </summary>
    Public gsSettingsFile As String

End Module
