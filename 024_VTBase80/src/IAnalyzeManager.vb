Imports System.Runtime.InteropServices

''' <summary>
''' Each sink passed to Notify should later go to UnNotify as the same object. Dispose comes
''' from IDisposable.
''' </summary>
<Guid("DC56B160-2AEB-4C4A-801F-5949F6942E8F")> _
Public Interface IAnalyzeManager
    Inherits IDisposable

#Region " Methods "

    ''' <summary>
    ''' Used to create the notification object.  Creates oNotify. 
    ''' </summary>
    Sub Notify(ByVal oNotify As INSAnalyzeNotify)


    ''' <summary>
    ''' Used to delete the notify object.  Destroys oNotify after announcement
    ''' </summary>
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)

#End Region

End Interface
