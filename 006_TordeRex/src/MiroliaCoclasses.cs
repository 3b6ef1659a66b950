namespace TordeRex
{
    /// <summary>
    /// Coclass interfaces: each stands for its coclass and is the type callers hold (031 declares
    /// its fields and arguments with these names). Each extends the coclass's default interface;
    /// the order client also carries the .NET events of its source interface. There is no COM
    /// here, so the broker software's stand-in (stubs/MiroliaDesktop) implements them.
    /// </summary>
    public interface MiroliaOrderClient : IMiroliaOrderClient, _IMiroliaOrderClientEvents_Event { }
    public interface MiroliaAccount : IMiroliaAccount { }
    public interface MiroliaAccounts : IMiroliaAccounts { }
    public interface MiroliaOpenOrder : IMiroliaOpenOrder { }
    public interface MiroliaOpenOrders : IMiroliaOpenOrders { }
    public interface MiroliaOrderHistory : IMiroliaOrderHistory { }
    public interface MiroliaOrderHistories : IMiroliaOrderHistories { }
    public interface MiroliaPosition : IMiroliaPosition { }
    public interface MiroliaPositions : IMiroliaPositions { }
    public interface MiroliaPositionStrategyGroup : IMiroliaPositionStrategyGroup { }
    public interface MiroliaPositionStrategyGroups : IMiroliaPositionStrategyGroups { }
    public interface MiroliaPositionStrategyLeg : IMiroliaPositionStrategyLeg { }
    public interface MiroliaRoute : IMiroliaRoute { }
    public interface MiroliaRoutes : IMiroliaRoutes { }
    public interface MiroliaStrategyLeg : IMiroliaStrategyLeg { }
    public interface MiroliaStrategyLegs : IMiroliaStrategyLegs { }
    public interface MiroliaSubmitStrategyLeg : IMiroliaSubmitStrategyLeg { }
    public interface MiroliaSubmitStrategyLegs : IMiroliaSubmitStrategyLegs { }

    /// <summary>
    /// One history record of an order (submit, acknowledge, fill, reject, cancel), as the
    /// OnHistoryAdded event hands it over. BuySell is 0 for a cancel.
    /// </summary>
    public interface IMiroliaOrderHistory
    {
        string OrderNumber { get; }
        int BuySell { get; }
        int Event { get; }
        double Price { get; }
        int Quantity { get; }
        int SharesFilled { get; }
        string Message { get; }
    }

    /// <summary>
    /// The leg interfaces are named by the strategy collections; nothing here reads a leg.
    /// </summary>
    public interface IMiroliaStrategyLeg { }
    public interface IMiroliaSubmitStrategyLeg { }
    public interface IMiroliaPositionStrategyLeg { }

    /// <summary>
    /// The .NET events of the order client's source interface _IMiroliaOrderClientEvents, one for
    /// each of its methods, with the delegates declared beside it.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public interface _IMiroliaOrderClientEvents_Event
    {
        event _IMiroliaOrderClientEvents_OnConnectEventHandler OnConnect;
        event _IMiroliaOrderClientEvents_OnCloseEventHandler OnClose;
        event _IMiroliaOrderClientEvents_OnLogonSucceedEventHandler OnLogonSucceed;
        event _IMiroliaOrderClientEvents_OnSubmitEventHandler OnSubmit;
        event _IMiroliaOrderClientEvents_OnAcknowledgeEventHandler OnAcknowledge;
        event _IMiroliaOrderClientEvents_OnExecuteEventHandler OnExecute;
        event _IMiroliaOrderClientEvents_OnRemoveEventHandler OnRemove;
        event _IMiroliaOrderClientEvents_OnHistoryAddedEventHandler OnHistoryAdded;
        event _IMiroliaOrderClientEvents_OnPositionAddedEventHandler OnPositionAdded;
        event _IMiroliaOrderClientEvents_OnPositionUpdatedEventHandler OnPositionUpdated;
        event _IMiroliaOrderClientEvents_OnBalanceUpdateEventHandler OnBalanceUpdate;
        event _IMiroliaOrderClientEvents_OnDefaultAccountChangedEventHandler OnDefaultAccountChanged;
        event _IMiroliaOrderClientEvents_OnAccountLoadingEventHandler OnAccountLoading;
        event _IMiroliaOrderClientEvents_OnAccountLoadedEventHandler OnAccountLoaded;
        event _IMiroliaOrderClientEvents_OnCancelPlacedEventHandler OnCancelPlaced;
        event _IMiroliaOrderClientEvents_OnReplacePlacedEventHandler OnReplacePlaced;
        event _IMiroliaOrderClientEvents_OnReplaceRejectedEventHandler OnReplaceRejected;
        event _IMiroliaOrderClientEvents_OnCancelRejectedEventHandler OnCancelRejected;
        event _IMiroliaOrderClientEvents_OnAccountUnavailableEventHandler OnAccountUnavailable;
        event _IMiroliaOrderClientEvents_OnPositionStrategyGroupAddedEventHandler OnPositionStrategyGroupAdded;
        event _IMiroliaOrderClientEvents_OnPositionStrategyGroupUpdatedEventHandler OnPositionStrategyGroupUpdated;
        event _IMiroliaOrderClientEvents_OnPositionStrategyGroupRemovedEventHandler OnPositionStrategyGroupRemoved;
        event _IMiroliaOrderClientEvents_OnJournalSubmitEventHandler OnJournalSubmit;
        event _IMiroliaOrderClientEvents_OnBeforeAccountsReloadEventHandler OnBeforeAccountsReload;
    }
}
