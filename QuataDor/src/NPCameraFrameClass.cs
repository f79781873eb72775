/*
 * Wraps a creatable COM frame object that holds NPObject entries, read by index through Item or by
 * foreach through the wrapped enumerator. GetObjectData copies raw data into a caller's byte
 * array, and Free is a native call. Nothing is stored on the .NET side.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;

namespace QuataDor
{
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [DefaultMember("Item")]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("4656500B-863B-48F6-8725-AB029769EA89")]
    [ComImport]
    public class NPCameraFrameClass : INPCameraFrame, NPCameraFrame, IEnumerable
    {
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern IEnumerator GetEnumerator();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0)]
        public virtual extern NPObject Item([In] int a_vlIndex);

        /// <summary>
        /// BufferSize must match the length of the array whose first element is passed as Buffer;
        /// the int result is defined by the native code.
        /// </summary>
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int GetObjectData([In] ref byte Buffer, [In] int BufferSize);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(50)]
        public virtual extern void Free();
    }
}
