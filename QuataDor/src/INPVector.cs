/*
 * Declares a dual COM interface whose object is created and run natively, and which .NET reaches
 * through the runtime's COM interop. Each member carries a dispatch ID, so it can be called
 * through the vtable or late-bound through IDispatch. The six read-only properties come back as
 * VARIANTs, and Update takes a camera together with one of its frames. No state is held on the
 * .NET side, so any order between these calls is kept by the native object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace QuataDor
{
    [Guid("9124C9A8-9296-4E89-973D-4F3C502E36CA")]
    [TypeLibType(TypeLibTypeFlags.FDual |TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface INPVector
    {
        /// <summary>
        /// Struct marshaling turns the returned VARIANT into a boxed .NET value, so callers must
        /// cast or convert it to the type they need.
        /// </summary>
        [DispId(1)]
        object Yaw
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return:MarshalAs(UnmanagedType.Struct)]
            [DispId(1)]
            get;
        }

        [DispId(2)]
        object Pitch
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return:MarshalAs(UnmanagedType.Struct)]
            [DispId(2)]
            get;
        }

        [DispId(3)]
        object Roll
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return:MarshalAs(UnmanagedType.Struct)]
            [DispId(3)]
            get;
        }

        [DispId(4)]
        object X
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return:MarshalAs(UnmanagedType.Struct)]
            [DispId(4)]
            get;
        }

        [DispId(5)]
        object Y
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return:MarshalAs(UnmanagedType.Struct)]
            [DispId(5)]
            get;
        }

        [DispId(6)]
        object Z
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return:MarshalAs(UnmanagedType.Struct)]
            [DispId(6)]
            get;
        }

        [DispId(50)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Update([MarshalAs(UnmanagedType.Interface), In] NPCamera pCamera, [MarshalAs(UnmanagedType.Interface), In] NPCameraFrame pFrame);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(51)]
        void Reset();
    }
}
