/*
 * Declares a COM dispatch interface for a collection that foreach can walk, plus two parameterless
 * methods, LockItems and UnlockItems, that are called by dispatch ID.
 */
namespace TelleRo
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("31E2C5CF-D7AB-4F96-8A0D-78DEACFE033D"), TypeLibType(0x1040)]
    [ComImport]
    public interface IMiroliaAlerts : IEnumerable
    {
        /// <summary>
        /// The custom marshaler wraps the COM enumerator returned here as a .NET IEnumerator.
        /// Dispatch ID -4 is the one COM uses for enumeration.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        IEnumerator GetEnumerator();
        [DispId(0xd0)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void LockItems();
        [DispId(0xd1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void UnlockItems();
    }
}
