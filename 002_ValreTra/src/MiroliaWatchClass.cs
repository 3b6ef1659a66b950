/*
 * Binds the COM control named by the CLSID in its Guid attribute to .NET. Constructing
 * MiroliaWatchClass creates the control through COM. Each extern method has no managed body and
 * forwards to the control under the DispId on its attribute. ComSourceInterfaces names
 * _DMiroliaWatchEvents, written in the null-separated, double-null-terminated form, as the event
 * source behind the .NET events of _DMiroliaWatchEvents_Event.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
    [TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FControl)]
[Guid("53B032AF-20B8-47C1-8D13-DADE23622590")]
[ClassInterface(ClassInterfaceType.None)]
[ComSourceInterfaces("ValreTra._DMiroliaWatchEvents\0\0")]
    [ComImport()]
    public partial class MiroliaWatchClass : _DMiroliaWatch, MiroliaWatch, _DMiroliaWatchEvents_Event
    {
        /// <summary>
        /// These DispIds must match the control's type library, because dispatch goes by number
        /// rather than by name.
        /// </summary>
        [System.Runtime.InteropServices.DispId(202)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void AddSymbol([MarshalAs(UnmanagedType.BStr)] string Symbol);
        [System.Runtime.InteropServices.DispId(203)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void RemoveSymbol([MarshalAs(UnmanagedType.BStr)] string Symbol);
        [System.Runtime.InteropServices.DispId(204)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetDefaultWatchlist();
        [System.Runtime.InteropServices.DispId(205)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void RenameWatchlist([MarshalAs(UnmanagedType.BStr)] string NewName);
        /// <summary>
        /// The returned BSTR is converted to a managed string, and DispId 211 matches GetExportData
        /// on the other control interfaces.
        /// </summary>
        [System.Runtime.InteropServices.DispId(211)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetExportData();
    }
}
