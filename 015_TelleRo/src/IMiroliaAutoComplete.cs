/*
 * Declares a vtable-based COM interface that takes a window handle in Attach, GetOptions and
 * SetOptions, and single string items in AddItem and RemoveItem.
 */
namespace TelleRo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Because the interface is IUnknown-based, calls bind by slot position, so these methods must
    /// stay in this order.
    /// </summary>
    [Guid("AFE78189-0B08-4D99-8225-032C48F06BBD"), TypeLibType(TypeLibTypeFlags.FOleAutomation), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComImport]
    public interface IMiroliaAutoComplete
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Attach([In] int hWnd, int dwOptions);
        /// <summary>
        /// The interop marshaler passes each string as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddItem([In, MarshalAs(UnmanagedType.BStr)] string bstrAdd);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveItem([In, MarshalAs(UnmanagedType.BStr)] string bstrRemove);
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetOptions([In] int hWnd);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetOptions([In] int hWnd, int dwFlags);
    }
}
