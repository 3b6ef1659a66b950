Option Strict On

''' <summary>
''' A script object (CVBAIndicator, CVBAFuncFloat...) that holds a delegate to its compiled
''' script: after each build CIDE.UpdateDelegates has it bind the delegate anew.
''' </summary>
Friend Interface ICompileNotification
    ''' <summary>Unique among the registered objects.</summary>
    Function Key() As String
    ''' <summary>Where the object was made, to find the ones never disposed.</summary>
    Function StackTrace() As String
    Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject)
End Interface
