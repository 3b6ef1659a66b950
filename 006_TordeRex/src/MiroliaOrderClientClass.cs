/*
 * Imports the central COM order client. It connects and disconnects, submits, cancels and replaces
 * orders, submits multi-leg strategies, and exposes the Accounts, OpenOrders, Positions and Routes
 * collections. Each order call returns a bool and hands back a message through a ref string that
 * the component can overwrite. Component callbacks arrive through the listed events, and the
 * source interface is named in a string where null characters separate and end the list. Accounts
 * from Accounts can be passed as pAcct, and order numbers read from OpenOrders can be passed as
 * bstrOrdNum, so the collections feed these calls.
 */
namespace TordeRex {
	/// <summary>
	/// Main order-entry COM class. ComSourceInterfaces exposes its events through
	/// _IMiroliaOrderClientEvents, so handlers attach as .NET events.
	/// </summary>
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.Guid("5EA1AF13-222C-46DF-B8BA-3786B1E8C28E"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.ComSourceInterfaces("TordeRex._IMiroliaOrderClientEvents\0\0"), System.Runtime.InteropServices.TypeLibType((System.Int16)2)]
	public class MiroliaOrderClientClass : IMiroliaOrderClient, MiroliaOrderClient, _IMiroliaOrderClientEvents_Event {
		/// <summary>
		/// Connect and Disconnect return nothing, so the call itself gives the caller no result.
		/// IsConnected is a separate query that takes no arguments.
		/// </summary>
		[System.Runtime.InteropServices.DispId(1), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void Connect();
		[System.Runtime.InteropServices.DispId(2), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void Disconnect();
		/// <summary>
		/// COM arguments are positional, so each must follow the declared order. Ints and doubles
		/// pass by value, strings as BSTRs, pAcct as an interface pointer, and timeActivate and
		/// timeExpire as OLE Automation DATE values. pbstrRetMsg is an [In, Out] ref, so C# needs
		/// an initialized variable, and the component may replace its contents. The bool return is
		/// separate from that message.
		/// </summary>
		[System.Runtime.InteropServices.DispId(3), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool Submit([System.Runtime.InteropServices.In] int lBuySell, int lVolume, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol, double dPrice, double dStopPrice, int lTif, int lCapacity, int lOrdType, int lVolType, int lDisplayQty, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MiroliaAccount pAcct, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrMarket, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrPrefMMID, double dPriceOther, double dPriceOther2, System.DateTime timeActivate, System.DateTime timeExpire, int lExpMonth, int lExpYear, double dStrikePrice, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrCondSymbol, int lCondType, double dCondPrice, int lGroupType, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrGroupID, bool bManuallyPlaced, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Out, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string pbstrRetMsg);
		/// <summary>
		/// Takes the order number and the same in-out message string as Submit. After the call, the
		/// caller's variable holds whatever string the component left in it.
		/// </summary>
		[System.Runtime.InteropServices.DispId(4), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool Cancel([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrOrdNum, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Out, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string pbstrRetMsg);
		/// <summary>
		/// The order is identified only by bstrOrdNum, so no symbol, side or account is passed. The
		/// other arguments carry the new quantity, display quantity, type, time in force, prices
		/// and condition in the declared order, with the same in-out pbstrRetMsg as Submit.
		/// </summary>
		[System.Runtime.InteropServices.DispId(5), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool Replace([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrOrdNum, int lQuantity, int lDisplayQty, int lOrdType, int lTif, double dPrice, double dStopPrice, double dPriceOther, double dPriceOther2, int lCondType, double dCondPrice, bool bManuallyPlaced, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Out, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string pbstrRetMsg);
		[System.Runtime.InteropServices.DispId(6), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool IsConnected();
		[System.Runtime.InteropServices.DispId(17), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool GotInitialLogonSucceed();
		/// <summary>
		/// Takes an underlier and a legs collection, pLegs, passed as an interface pointer, in
		/// place of the single symbol, side, expiry and strike arguments of Submit.
		/// IMiroliaSubmitStrategyLegs.AddLeg is where such per-leg values appear. Like Submit, this
		/// call has a DATE-marshaled timeActivate and an [In, Out] ref pbstrRetMsg.
		/// </summary>
		[System.Runtime.InteropServices.DispId(21), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool SubmitStrategy([System.Runtime.InteropServices.In] int lOpenClose, int lVolume, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrUnderlier, double dPrice, int lTif, int lCapacity, int lOrdType, int lVolType, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MiroliaAccount pAcct, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrMarket, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrCondSymbol, int lCondType, double dCondPrice, System.DateTime timeActivate, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MiroliaSubmitStrategyLegs pLegs, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Out, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string pbstrRetMsg);
		/// <summary>
		/// The events of _IMiroliaOrderClientEvents_Event, raised by the component.
		/// </summary>
		public virtual extern event _IMiroliaOrderClientEvents_OnConnectEventHandler OnConnect;
		/// <summary>
		/// Each handler type is a delegate named after its event. Adding a handler makes the
		/// runtime subscribe to the component's source interface through COM connection points, and
		/// removing it unsubscribes.
		/// </summary>
		public virtual extern event _IMiroliaOrderClientEvents_OnCloseEventHandler OnClose;
		public virtual extern event _IMiroliaOrderClientEvents_OnLogonSucceedEventHandler OnLogonSucceed;
		public virtual extern event _IMiroliaOrderClientEvents_OnSubmitEventHandler OnSubmit;
		public virtual extern event _IMiroliaOrderClientEvents_OnAcknowledgeEventHandler OnAcknowledge;
		public virtual extern event _IMiroliaOrderClientEvents_OnExecuteEventHandler OnExecute;
		public virtual extern event _IMiroliaOrderClientEvents_OnRemoveEventHandler OnRemove;
		public virtual extern event _IMiroliaOrderClientEvents_OnHistoryAddedEventHandler OnHistoryAdded;
		public virtual extern event _IMiroliaOrderClientEvents_OnPositionAddedEventHandler OnPositionAdded;
		public virtual extern event _IMiroliaOrderClientEvents_OnPositionUpdatedEventHandler OnPositionUpdated;
		public virtual extern event _IMiroliaOrderClientEvents_OnBalanceUpdateEventHandler OnBalanceUpdate;
		public virtual extern event _IMiroliaOrderClientEvents_OnDefaultAccountChangedEventHandler OnDefaultAccountChanged;
		public virtual extern event _IMiroliaOrderClientEvents_OnAccountLoadingEventHandler OnAccountLoading;
		public virtual extern event _IMiroliaOrderClientEvents_OnAccountLoadedEventHandler OnAccountLoaded;
		public virtual extern event _IMiroliaOrderClientEvents_OnCancelPlacedEventHandler OnCancelPlaced;
		public virtual extern event _IMiroliaOrderClientEvents_OnReplacePlacedEventHandler OnReplacePlaced;
		public virtual extern event _IMiroliaOrderClientEvents_OnReplaceRejectedEventHandler OnReplaceRejected;
		public virtual extern event _IMiroliaOrderClientEvents_OnCancelRejectedEventHandler OnCancelRejected;
		public virtual extern event _IMiroliaOrderClientEvents_OnAccountUnavailableEventHandler OnAccountUnavailable;
		public virtual extern event _IMiroliaOrderClientEvents_OnPositionStrategyGroupAddedEventHandler OnPositionStrategyGroupAdded;
		public virtual extern event _IMiroliaOrderClientEvents_OnPositionStrategyGroupUpdatedEventHandler OnPositionStrategyGroupUpdated;
		public virtual extern event _IMiroliaOrderClientEvents_OnPositionStrategyGroupRemovedEventHandler OnPositionStrategyGroupRemoved;
		public virtual extern event _IMiroliaOrderClientEvents_OnJournalSubmitEventHandler OnJournalSubmit;
		public virtual extern event _IMiroliaOrderClientEvents_OnBeforeAccountsReloadEventHandler OnBeforeAccountsReload;
		/// <summary>
		/// These collection properties are read-only. The Accounts, OpenOrders and Positions
		/// objects are declared by MiroliaAccountsClass, MiroliaOpenOrdersClass and
		/// MiroliaPositionsClass, which implement those interfaces.
		/// </summary>
		public virtual extern MiroliaAccounts Accounts { get; }
		public virtual extern MiroliaOpenOrders OpenOrders { get; }
		public virtual extern MiroliaPositions Positions { get; }
		public virtual extern MiroliaRoutes Routes { get; }
	}
}
