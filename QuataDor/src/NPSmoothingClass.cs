/*
 * Wraps a creatable COM object whose Update and Reset run natively; no values are kept on the .NET
 * side.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace QuataDor
{
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("B4CA710D-9B17-42C3-846B-FC16876B6D5E")]
    [ComImport]
    public class NPSmoothingClass : INPSmoothing, NPSmoothing
    {
        /// <summary>
        /// Both values are packed into VARIANTs from boxed objects, so callers pass them as object
        /// and any conversion happens on the native side.
        /// </summary>
        [DispId(50)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Update([MarshalAs(UnmanagedType.Struct), In] object ValX, [MarshalAs(UnmanagedType.Struct)] object ValY);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(51)]
        public virtual extern void Reset();
    }
}
