/*
 * Wraps a creatable COM collection of cameras whose Enum and Synchronize calls run natively. The
 * cameras are read out by index through Item, or by foreach through GetEnumerator.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;

namespace QuataDor
{
    [ComSourceInterfaces("QuataDor._INPCameraCollectionEvents\0\0")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [DefaultMember("Item")]
    [Guid("1CA83C6F-70A6-40EB-836F-D9EEC0BD168F")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class NPCameraCollectionClass : INPCameraCollection, NPCameraCollection, _INPCameraCollectionEvents_Event, IEnumerable
    {
        /// <summary>
        /// Dispatch ID -4 is the standard new-enumerator ID; the custom marshaler wraps the
        /// returned COM enumerator as an IEnumerator so foreach over the collection works in .NET.
        /// </summary>
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        public virtual extern IEnumerator GetEnumerator();

        /// <summary>
        /// Dispatch ID 0 makes Item the default member, matching DefaultMember on the class, so
        /// late-bound callers can index the collection directly.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0)]
        public virtual extern NPCamera Item([In] int a_vlIndex);

        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Enum();

        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Synchronize();
    }
}
