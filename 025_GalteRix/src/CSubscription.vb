Option Strict Off
Option Explicit On

''' <summary>
''' A data file the data service keeps a client up to date with (a "poly line"): its name, the
''' market date of its data and when it was last updated.
''' </summary>
Public Class CSubscription

    Private ReadOnly msName As String
    Private ReadOnly mdMarketDate As Date
    Private ReadOnly mdLastUpdated As Date

    Public Sub New(ByVal sName As String, ByVal dMarketDate As Date, ByVal dLastUpdated As Date)
        msName = sName
        mdMarketDate = dMarketDate
        mdLastUpdated = dLastUpdated
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property MarketDate() As Date
        Get
            Return mdMarketDate
        End Get
    End Property

    Public ReadOnly Property LastUpdated() As Date
        Get
            Return mdLastUpdated
        End Get
    End Property

End Class

''' <summary>
''' The subscriptions of a symbols database, kept in its settings: [DataSubscriptions] for the
''' data, [Subscriptions] otherwise; each entry is name = market date|last updated.
''' </summary>
Public Class CSubscriptionCollection
    Inherits CollectionBase

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CSubscription
        Get
            Return CType(List.Item(nIndex), CSubscription)
        End Get
    End Property

    Public Sub Add(ByVal oSubscription As CSubscription)
        List.Add(oSubscription)
    End Sub

    Private Shared Function SectionName(ByVal bData As Boolean) As String
        Return If(bData, "DataSubscriptions", "Subscriptions")
    End Function

    Public Sub Load(ByVal oSettings As VCheck.CIni, ByVal bData As Boolean)
        Dim colItems As SortedList = Nothing
        Clear()
        If Not oSettings.GetItemListInSection(SectionName(bData), colItems) Then Exit Sub
        For Each oEntry As DictionaryEntry In colItems
            Dim asPart() As String = CStr(oEntry.Value).Split("|"c)
            If asPart.Length = 2 Then Add(New CSubscription(CStr(oEntry.Key), DateStringToUS(asPart(0)), DateStringToUS(asPart(1))))
        Next
    End Sub

    Public Sub Save(ByVal oSettings As VCheck.CIni, ByVal bData As Boolean)
        oSettings.DeleteSection(SectionName(bData))
        For Each oSubscription As CSubscription In List
            oSettings.SaveData(SectionName(bData), oSubscription.Name, VTUtility80.modDBUtils.DateFormatToUS(oSubscription.MarketDate) & "|" & VTUtility80.modDBUtils.DateFormatToUS(oSubscription.LastUpdated))
        Next
    End Sub

End Class
