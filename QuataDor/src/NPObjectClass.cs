/*
 * Wraps a creatable COM object with one native call, Transform, which takes a camera as an
 * interface pointer; nothing is computed or stored on the .NET side.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace QuataDor
{
    [Guid("B696B174-5B53-4DDD-B78B-CA75C072C85A")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class NPObjectClass : INPObject, NPObject
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(50)]
        public virtual extern void Transform([MarshalAs(UnmanagedType.Interface), In] NPCamera pCamera);
    }
}
