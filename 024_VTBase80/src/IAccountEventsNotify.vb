Imports System.Runtime.InteropServices

''' <summary>
''' Listeners of this type are registered through IBrokerClient.AdviseAccountEvents. They are
''' removed with the handle string that call returns, not with the object itself.
''' </summary>
<Guid("307C474D-7EF2-4ED6-AF0F-6A57811F39CA")> _
Public Interface IAccountEventsNotify

#Region " Properties "
    ReadOnly Property Name() As String
#End Region

#Region " Methods "
    ''' <summary>
    ''' Account added to a broker or data feed
    ''' </summary>
    Sub AccountAdded(ByVal oAccount As IAccount)


    ''' <summary>
    ''' Account removed from a broker or data feed
    ''' </summary>
    Sub AccountRemoved(ByVal oAccount As IAccount)

    ''' <summary>
    ''' Account updated
    ''' </summary>
    Sub AccountUpdated(ByVal oAccount As IAccount)

    ''' <summary>
    ''' Account options changed 
    ''' </summary>
    Sub AccountChanged(ByVal oAccount As IAccount)

    ''' <summary>
    ''' AccountDefaultChanged is a separate callback from AccountChanged.
    ''' </summary>
    Sub AccountDefaultChanged(ByVal oAccount As IAccount)
#End Region

End Interface
