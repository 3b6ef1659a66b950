/*
 * Declares _DMiroliaOptChainEvents, the IDispatch event interface the control calls by DispId,
 * with a matching delegate per method so managed code can subscribe. Arguments arrive in declared
 * order. The parameter list of each method and delegate must therefore keep the control's order
 * and types.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
    [Guid("F431DFA8-4E1B-4000-B75B-6720C980C7AC")]
[TypeLibType(TypeLibTypeFlags.FDispatchable)]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComImport()]
    public interface _DMiroliaOptChainEvents
    {
        [System.Runtime.InteropServices.DispId(300)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnAccountChanged([MarshalAs(UnmanagedType.IDispatch)] object pNewAccount);
        [System.Runtime.InteropServices.DispId(311)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnPutCallChanged([In] int PutCall);
        [System.Runtime.InteropServices.DispId(312)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnUnderlierChanged([MarshalAs(UnmanagedType.BStr)] string Underlier);
        [System.Runtime.InteropServices.DispId(303)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnOETemplateChanged([In] int NewTemplate);
        /// <summary>
        /// The six arguments are positional: a string symbol, a double strike, then four ints.
        /// Swapping the int parameters would still compile and bind, but handlers would get the
        /// wrong values.
        /// </summary>
        [System.Runtime.InteropServices.DispId(320)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnOptionSelected([MarshalAs(UnmanagedType.BStr)] string Symbol, [In] double dStrike, [In] int PutCall, [In] int lExpMonth, [In] int lExpYear, [In] int lParam);
    }
}
