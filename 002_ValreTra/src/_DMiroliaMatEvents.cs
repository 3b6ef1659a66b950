using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
    /// <summary>
    /// Outgoing events of the account list control. The sink must implement these dispatch ids.
    /// </summary>
    [Guid("346F02FA-CD19-4E19-8572-9B0210252BFD")]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
[TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _DMiroliaMatEvents
    {
        /// <summary>
/// Indicates the user has selected a new mat group for the control
/// </summary>
[System.Runtime.InteropServices.DispId(317)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnMATGroupChanged([MarshalAs(UnmanagedType.BStr)] string Group);
/// <summary>
/// Indicates the user has double-clicked on the mat
/// </summary>
[System.Runtime.InteropServices.DispId(318)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnAccountDblClk([MarshalAs(UnmanagedType.IDispatch)] object pAcct);
/// <summary>
/// Indicates the user has changed the mat tab control index
/// </summary>
[System.Runtime.InteropServices.DispId(319)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnActiveTabChanged([In] int NewIndex);
/// <summary>
/// Shares id 301 with the level 2 symbol event.
/// </summary>
[System.Runtime.InteropServices.DispId(301)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnSymbolChanged([MarshalAs(UnmanagedType.BStr)] string Symbol);
/// <summary>
/// The parameter is named Symbol, but the event is raised for account focus; handlers get whatever
/// string the control sends.
/// </summary>
[System.Runtime.InteropServices.DispId(330)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnManualAccountFocusChanged([MarshalAs(UnmanagedType.BStr)] string Symbol);
    }
}
