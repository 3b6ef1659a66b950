#pragma warning disable 1591

namespace TordeRex {
    
    
    /// <summary>
    /// A ComImport class: creating it or casting to it yields a runtime callable wrapper over the
    /// COM object whose class ID is this GUID, and each extern member forwards to that object.
    /// ClassInterfaceType.None means no class interface is generated, so callers reach members
    /// through the implemented interfaces. Implementing IEnumerable lets foreach walk the
    /// collection.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.GuidAttribute("AC7B5D84-7E4B-4B16-9DA7-1D0112F522A5")]
    public class MiroliaRoutesClass : TordeRex.IMiroliaRoutes, TordeRex.MiroliaRoutes, System.Collections.IEnumerable
    {
        
        /// <summary>
        /// Looks up one item by name. The name crosses as a BSTR and the result comes back as an
        /// interface pointer wrapped in a managed proxy. What comes back for a name with no match
        /// is decided by the server, not by this declaration.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern TordeRex.MiroliaRoute Find([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrName);
        
        /// <summary>
        /// Dispatch ID -4 is the standard COM identifier for a collection's new-enumerator member.
        /// The custom marshaler wraps the server's IEnumVARIANT as a managed IEnumerator, which is
        /// what makes foreach over this class work. Changing either attribute breaks enumeration.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
        
        /// <summary>
        /// LockItems and UnlockItems sit at dispatch IDs 208 and 209 in all three collection
        /// classes here. Their effect is defined entirely by the server, and these declarations
        /// only forward the call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(208)]
        public virtual extern void LockItems();
        
        [System.Runtime.InteropServices.DispIdAttribute(209)]
        public virtual extern void UnlockItems();
    }
    
    /// <summary>
    /// Follows the same wrapper pattern as the routes collection, but for strategy legs. In place
    /// of a lookup by name it offers two lookups, one by leg symbol and one by leg reference ID.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.GuidAttribute("F0C57064-A8D5-4B46-BA18-D010E582A769")]
    public class MiroliaStrategyLegsClass : TordeRex.IMiroliaStrategyLegs, TordeRex.MiroliaStrategyLegs, System.Collections.IEnumerable
    {
        
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
        
        [System.Runtime.InteropServices.DispIdAttribute(208)]
        public virtual extern void LockItems();
        
        [System.Runtime.InteropServices.DispIdAttribute(209)]
        public virtual extern void UnlockItems();
        
        /// <summary>
        /// FindByLegSymbol and FindByLegRefID sit at dispatch IDs 4 and 5. Each passes its key in
        /// as a BSTR and returns the matching leg as an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern TordeRex.MiroliaStrategyLeg FindByLegSymbol([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol);
        
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern TordeRex.MiroliaStrategyLeg FindByLegRefID([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrLegRefID);
    }
    
    /// <summary>
    /// The only one of the three collection classes whose type-library attribute carries
    /// FCanCreate, which marks it as creatable. A client can therefore construct it with new, and
    /// through ComImport that activates the COM class registered under this GUID. It is then filled
    /// with AddLeg.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("F0C57064-A8D5-4B46-BA18-D010E582A775")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    public class MiroliaSubmitStrategyLegsClass : TordeRex.IMiroliaSubmitStrategyLegs, TordeRex.MiroliaSubmitStrategyLegs, System.Collections.IEnumerable
    {
        
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
        
        [System.Runtime.InteropServices.DispIdAttribute(208)]
        public virtual extern void LockItems();
        
        [System.Runtime.InteropServices.DispIdAttribute(209)]
        public virtual extern void UnlockItems();
        
        /// <summary>
        /// Appends one leg built from its six arguments and returns the new leg's interface.
        /// lBuySell, lExpMonth and lExpYear are plain 32-bit ints whose accepted values the server
        /// defines. dRatio and dStrikePrice cross as doubles.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern TordeRex.MiroliaSubmitStrategyLeg AddLeg([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol, int lBuySell, double dRatio, int lExpMonth, int lExpYear, double dStrikePrice);
        
        /// <summary>
        /// Takes no arguments and returns nothing. Any change it makes is visible only in the legs
        /// read back afterwards, for example through FindByLegSymbol or by enumerating.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        public virtual extern void Normalize();
        
        /// <summary>
        /// Uses dispatch ID 4, the same as FindByLegSymbol on the read-only legs collection, but
        /// here the return type is the submit-leg interface rather than the plain leg.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern TordeRex.MiroliaSubmitStrategyLeg FindByLegSymbol([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol);
    }
    
    /// <summary>
    /// A flat record that crosses to COM by value. Sequential layout with Pack=8 makes the
    /// marshaller place fields in declaration order, each aligned to the smaller of its own size
    /// and 8 bytes. Fields must therefore not be reordered, inserted or removed unless the native
    /// definition changes with them. The strings and the account field are converted to BSTRs and
    /// an interface pointer during marshalling, so the native copy is a separate block built from
    /// this managed value.
    /// </summary>
    [System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack=8)]
    [System.Runtime.InteropServices.GuidAttribute("9035546B-C75A-408E-94CF-B8D0CFF0166A")]
    public struct OrderParams
    {
        
        /// <summary>
        /// Worked layout: lBuySell is at offset 0 and lVolume at 4. bstrSymbol, a pointer, starts
        /// at 8 and ends at 12 in a 32-bit process or at 16 in a 64-bit one. In either case dPrice
        /// is padded to offset 16 to stay 8-byte aligned, and dStopPrice follows at 24.
        /// </summary>
        public int lBuySell;
        
        public int lVolume;
        
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public string bstrSymbol;
        
        public double dPrice;
        
        public double dStopPrice;
        
        /// <summary>
        /// The five ints from lTif to lDisplayQty run from offset 32 to 52. pAcct then lands at 52
        /// in a 32-bit process but is padded to 56 in a 64-bit one, so every offset from here on
        /// differs by process bitness.
        /// </summary>
        public int lTif;
        
        public int lCapacity;
        
        public int lOrdType;
        
        public int lVolType;
        
        public int lDisplayQty;
        
        /// <summary>
        /// Marshalled as an interface pointer to the account object; a null reference is passed as
        /// a null pointer.
        /// </summary>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public TordeRex.MiroliaAccount pAcct;
        
        /// <summary>
        /// bstrMarket and bstrPrefMMID become two more BSTRs, which makes five string fields in all
        /// that the marshaller must allocate each time the record is passed.
        /// </summary>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public string bstrMarket;
        
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public string bstrPrefMMID;
        
        public double dPriceOther;
        
        public double dPriceOther2;
        
        /// <summary>
        /// By default interop marshals a System.DateTime field as an OLE Automation DATE.
        /// timeActivate and timeExpire are therefore converted from ticks to a fractional day count
        /// on the way to the server.
        /// </summary>
        public System.DateTime timeActivate;
        
        public System.DateTime timeExpire;
        
        /// <summary>
        /// lExpMonth, lExpYear and dStrikePrice carry the same names and types as the matching
        /// AddLeg parameters, so a single-leg order describes its contract with the same three
        /// values.
        /// </summary>
        public int lExpMonth;
        
        public int lExpYear;
        
        public double dStrikePrice;
        
        /// <summary>
        /// Together with lCondType and dCondPrice this forms a symbol, type code and price triple.
        /// The meaning of each lCondType number is set by the server.
        /// </summary>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public string bstrCondSymbol;
        
        public int lCondType;
        
        public double dCondPrice;
        
        /// <summary>
        /// lGroupType is a number paired with the string bstrGroupValue. As with the condition
        /// fields, the server interprets both.
        /// </summary>
        public int lGroupType;
        
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public string bstrGroupValue;
        
        /// <summary>
        /// Declared as a 16-bit short rather than bool. The marshaller copies its raw value
        /// unchanged, so a caller must store whatever number the server expects.
        /// </summary>
        public short bManuallyPlaced;
    }
    
    /// <summary>
    /// Each event method of the dispatch interface below has one delegate here with the same
    /// parameters, so a managed handler can be typed by its delegate. ComVisible(false) keeps these
    /// delegate types out of anything exported back to COM.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnConnectEventHandler([System.Runtime.InteropServices.In()] int lErrorCode);
    
    /// <summary>
    /// Like the connect handler, this one receives only an integer error code, which is passed
    /// through as the server sent it.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnCloseEventHandler([System.Runtime.InteropServices.In()] int lErrorCode);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnAccountLoadedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaAccount pAcct);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnAccountLoadingEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaAccount pAcct);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnAccountUnavailableEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaAccount pAcct);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnAcknowledgeEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnBalanceUpdateEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaAccount pAcct);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnDefaultAccountChangedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaAccount pAcct);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnCancelPlacedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnCancelRejectedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnExecuteEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnHistoryAddedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOrderHistory pHist);
    
    /// <summary>
    /// Takes no parameters, matching the event of the same name. The accounts-reload handler
    /// further down is the only other parameterless one.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnLogonSucceedEventHandler();
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnPositionAddedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaPosition pPos);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnPositionUpdatedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaPosition pPos);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnRemoveEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnReplacePlacedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnReplaceRejectedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
    
    /// <summary>
    /// The three strategy-group handlers all receive the same group interface, so one method with
    /// this signature can serve added, removed and updated events by being attached to each.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnPositionStrategyGroupAddedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaPositionStrategyGroup pGroup);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnPositionStrategyGroupRemovedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaPositionStrategyGroup pGroup);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnPositionStrategyGroupUpdatedEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaPositionStrategyGroup pGroup);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnSubmitEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
    
    /// <summary>
    /// The only handler here that receives a plain string rather than an error code or an object.
    /// It mirrors the hidden event at dispatch ID 27.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnJournalSubmitEventHandler([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrMsg);
    
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IMiroliaOrderClientEvents_OnBeforeAccountsReloadEventHandler();
    
    /// <summary>
    /// The outgoing interface the server calls back on. Because it is a pure IDispatch interface,
    /// the server raises each event by dispatch ID through IDispatch::Invoke, so the DispId on each
    /// method decides which handler runs, not its name or its position here. A class implementing
    /// this interface in C# must supply all of its methods, even those it leaves empty.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.GuidAttribute("08A3886E-798F-4F9D-9130-871326590FE7")]
    public interface _IMiroliaOrderClientEvents {
        
        /// <summary>
        /// PreserveSig on each event keeps the signature exactly as declared, with no HRESULT
        /// return added. lErrorCode arrives as the server sent it, and the server decides which
        /// value means success.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnConnect([System.Runtime.InteropServices.In()] int lErrorCode);
        
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnClose([System.Runtime.InteropServices.In()] int lErrorCode);
        
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnLogonSucceed();
        
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnSubmit([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
        
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnAcknowledge([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
        
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnExecute([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
        
        /// <summary>
        /// The dispatch IDs are not contiguous: 7 to 9 and 15 are not declared here, so only the
        /// listed IDs reach a handler.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnRemove([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
        
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnHistoryAdded([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOrderHistory pHist);
        
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnPositionAdded([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaPosition pPos);
        
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnPositionUpdated([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaPosition pPos);
        
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnBalanceUpdate([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaAccount pAcct);
        
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnDefaultAccountChanged([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaAccount pAcct);
        
        /// <summary>
        /// OnAccountLoading, at 17, precedes OnAccountLoaded, at 18, in ID order; the enumAcctState
        /// values below include matching loading and loaded states.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnAccountLoading([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaAccount pAcct);
        
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnAccountLoaded([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaAccount pAcct);
        
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnCancelPlaced([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
        
        [System.Runtime.InteropServices.DispIdAttribute(20)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnReplacePlaced([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
        
        [System.Runtime.InteropServices.DispIdAttribute(21)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnReplaceRejected([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
        
        [System.Runtime.InteropServices.DispIdAttribute(22)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnCancelRejected([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaOpenOrder pOrd);
        
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnAccountUnavailable([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaAccount pAcct);
        
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnPositionStrategyGroupAdded([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaPositionStrategyGroup pGroup);
        
        [System.Runtime.InteropServices.DispIdAttribute(25)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnPositionStrategyGroupUpdated([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaPositionStrategyGroup pGroup);
        
        [System.Runtime.InteropServices.DispIdAttribute(26)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnPositionStrategyGroupRemoved([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TordeRex.MiroliaPositionStrategyGroup pGroup);
        
        /// <summary>
        /// FHidden hides this event from type-library browsers, but the server can still raise it
        /// at dispatch ID 27 and a sink still receives it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(27)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnJournalSubmit([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrMsg);
        
        /// <summary>
        /// Dispatch ID 30 is the highest in this interface, and 28 and 29 are not declared.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(30)]
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        void OnBeforeAccountsReload();
    }
    
    /// <summary>
    /// Backed by int to match the COM enumeration. Only the numbers cross the boundary, so
    /// renumbering breaks every state check against values the server reports.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("1588AF7A-7641-4B37-8BB6-7C6BA03561E9")]
    public enum enumAcctState : int
    {
        /// <summary>
        /// Zero is default(enumAcctState), so an enum field that was never assigned reads as
        /// asUnloaded.
        /// </summary>
        asUnloaded = 0,
        asLoading = 1,
        asReloading = 2,
        asLoaded = 3,
        /// <summary>
        /// The name callers test an account's State against once it is loaded and open for trading.
        /// </summary>
        MIROLIA_ACCT_ENABLED = asLoaded,
        /// <summary>
        /// asUnavailable comes after asLoaded numerically. A check such as state &gt;= asLoaded
        /// would therefore also accept 4, and comparing for equality with asLoaded or its alias is
        /// the precise test. Because the alias and asLoaded share the value 3, a switch cannot list
        /// both as case labels, and ToString on 3 may return either name.
        /// </summary>
        asUnavailable = 4,
    }
    
    /// <summary>
    /// Strategy codes running from 0 through 30 with no gaps. oscNone, at 0, is the default value
    /// of the type.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("990B7437-B2E3-4FFA-B398-0309C52BE6DF")]
    public enum enumOptionStrategyCode : int
    {
        oscNone = 0,
        oscCoveredCall = 1,
        oscCoveredPut = 2,
        oscProtectiveCall = 3,
        oscProtectivePut = 4,
        oscLongStraddle = 5,
        oscCollar = 6,
        oscCSEP = 7,
        oscDebitCallSpread = 8,
        oscDebitPutSpread = 9,
        oscCreditCallSpread = 10,
        oscCreditPutSpread = 11,
        oscLongCallButterfly = 12,
        oscLongPutButterfly = 13,
        oscLongCallCondor = 14,
        oscLongPutCondor = 15,
        oscLongIronButterfly = 16,
        oscLongIronCondor = 17,
        oscShortIronButterfly = 18,
        oscShortIronCondor = 19,
        oscLongBoxSpread = 20,
        oscShortBoxSpread = 21,
        oscShortStraddle = 22,
        oscShortCallButterfly = 23,
        oscShortPutButterfly = 24,
        oscShortCallCondor = 25,
        oscShortPutCondor = 26,
        /// <summary>
        /// oscUnknown sits at 27, inside the range rather than at its end. Codes 28 to 30 are named
        /// strategies above it, so a test like code &lt; oscUnknown does not cover every named
        /// strategy.
        /// </summary>
        oscUnknown = 27,
        oscForwardConversion = 28,
        oscReverseConversion = 29,
        /// <summary>
        /// The highest named value is 30. C# still accepts any larger int cast to this enum; such a
        /// value simply has no name, and ToString returns the number.
        /// </summary>
        oscShortStraddleLev3 = 30,
    }
}

#pragma warning restore 1591
