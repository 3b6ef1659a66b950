Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity. Clients are keyed by broker name in the default property,
''' RemoveClient, ContainsClient and AddClient.
''' </summary>
<Guid("2926B833-6501-40FF-A553-A895D5C63211")> _
Public Interface IBrokerClientCollection
    ''' <summary>
    ''' <param name="sBrokerName">The name of the broker</param>
    ''' </summary>
    Default Property Client(ByVal sBrokerName As String) As IBrokerClient

    Sub ClearClients()

    Sub RemoveClient(ByVal sBrokerName As String)

    ''' <summary>
    ''' Check for existance of broker client in collection
    ''' <param name="sBrokerName">The name of the broker</param>
    ''' </summary>
    Function ContainsClient(ByVal sBrokerName As String) As Boolean

    ''' <summary>
    ''' Add the broker client to the collection of clients
    ''' <param name="sBrokerName">The name of the broker.</param>
    ''' <param name="oBrokerClient">The broker client interface.</param>
    ''' </summary>
    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)

    ''' <summary>
    ''' Clients returns an array, while IAccountCollection.Accounts returns a List. Code
    ''' treating both collections alike must allow for the difference.
    ''' </summary>
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer

End Interface
