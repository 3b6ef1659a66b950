''' <summary>
''' Holds fixed string constants, readable only inside this assembly: two identical project names, a
''' namespace name and a log file name.
''' </summary>
Friend Module modMain
	Friend Const PROJECT_NAME As String = "MoneyZone"
	Friend Const PROJECT_NAME_SHORT As String = "MoneyZone"
	Friend Const PROJECT_NAMESPACE As String = "VTMoneyZone80"
    Friend Const LOGFILE As String = "VelmeVik.log"
End Module
