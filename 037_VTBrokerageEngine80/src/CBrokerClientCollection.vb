' Keeps the brokerage's broker clients in two structures that must stay in step: a
' case-insensitive dictionary for lookup by name, and a list of names in the order they were first
' added, which Clients and NumClients read. Every add or replace goes through the Client setter.
' That setter extends the list only for a name the dictionary lacks, and ClearClients and
' RemoveClient change both structures together.
Imports VTBase80

''' <summary>
''' The broker clients of the brokerage, by name (ignoring case), in the order they were added.
''' </summary>
Public Class CBrokerClientCollection
    Implements IBrokerClientCollection

    ''' <summary>
    ''' Each name keeps the spelling it had when first added. Setting an existing name again in
    ''' another casing neither adds a list entry nor changes the dictionary's stored key.
    ''' </summary>
    Private mcolNames As New List(Of String)
    Private mcolClients As New Dictionary(Of String, IBrokerClient)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Get returns Nothing for an unknown name; Set replaces a known client or adds it.
    ''' </summary>
    Private Property Client(ByVal sBrokerName As String) As IBrokerClient Implements IBrokerClientCollection.Client
        Get
            Dim oClient As IBrokerClient = Nothing
            mcolClients.TryGetValue(sBrokerName, oClient)
            Return oClient
        End Get
        Set(ByVal oValue As IBrokerClient)
            ' Replacing a client keeps its place. For example, setting "A", then "B", then "a"
            ' leaves the order A, B, with the newer client under A.
            If Not mcolClients.ContainsKey(sBrokerName) Then mcolNames.Add(sBrokerName)
            mcolClients(sBrokerName) = oValue
        End Set
    End Property

    Private Sub ClearClients() Implements IBrokerClientCollection.ClearClients
        mcolNames.Clear()
        mcolClients.Clear()
    End Sub

    Private Sub RemoveClient(ByVal sBrokerName As String) Implements IBrokerClientCollection.RemoveClient
        If Not mcolClients.ContainsKey(sBrokerName) Then Exit Sub
        mcolClients.Remove(sBrokerName)
        ' The list is matched without regard to case, like the dictionary, so removing "abc" also
        ' drops a name stored as "ABC".
        mcolNames.RemoveAll(Function(sName) StrComp(sName, sBrokerName, CompareMethod.Text) = 0)
    End Sub

    Private Function ContainsClient(ByVal sBrokerName As String) As Boolean Implements IBrokerClientCollection.ContainsClient
        Return mcolClients.ContainsKey(sBrokerName)
    End Function

    Private Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient) Implements IBrokerClientCollection.AddClient
        Client(sBrokerName) = oBrokerClient
    End Sub

    Private ReadOnly Property Clients() As IBrokerClient() Implements IBrokerClientCollection.Clients
        Get
            ' Clients are returned in first-added order. Each listed name is a dictionary key, so
            ' the lookup finds a client for every entry.
            Return mcolNames.ConvertAll(Function(sName) mcolClients(sName)).ToArray()
        End Get
    End Property

    Private ReadOnly Property NumClients() As Integer Implements IBrokerClientCollection.NumClients
        Get
            ' The list and the dictionary hold the same names, so either count gives the same
            ' number.
            Return mcolNames.Count
        End Get
    End Property

End Class
