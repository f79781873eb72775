/*
 * Binds a creatable COM class, so that constructing NPAviClass activates the native object through
 * COM. Start, Stop and AddFrame all run natively, with a camera and its frame passed as interface
 * pointers. ClassInterface None means no extra class interface is generated.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace QuataDor
{
    [Guid("FE7D5FB3-0560-49ED-BF49-CE9996C62A6B")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class NPAviClass : INPAvi, NPAvi
    {
        [DispId(50)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Start();

        [DispId(51)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Stop();

        [DispId(52)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void AddFrame([MarshalAs(UnmanagedType.Interface), In] NPCamera pCamera, [MarshalAs(UnmanagedType.Interface), In] NPCameraFrame pFrame);
    }
}
