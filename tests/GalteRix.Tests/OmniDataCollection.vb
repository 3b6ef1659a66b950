''' <summary>
''' The library keeps its stores and lists in process-wide state, so its tests share one program
''' folder and run one after another. OmniScans is opened on it as the program opens it.
''' </summary>
<CollectionDefinition("OmniData")>
Public Class OmniDataCollection
    Implements ICollectionFixture(Of COmniDataFixture)
End Class

Public Class COmniDataFixture

    Friend ReadOnly Folder As New COmniDataFolder
    Public ReadOnly OmniScans As New COmniScans

    Public Sub New()
        OmniScans.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
    End Sub

End Class
