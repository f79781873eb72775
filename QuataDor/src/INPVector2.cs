/*
 * Declares a second dual COM interface with the same six read-only values as INPVector, and Update
 * and Reset under the same dispatch IDs. It adds four read-write distance values, a read-only
 * Tracking value and GetPoint. It does not derive from INPVector, so one cannot be used as the
 * other unless the COM object accepts the cast through QueryInterface. All values cross the
 * boundary as VARIANTs held in object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace QuataDor
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("9124C9A9-9296-4E89-973D-4F3C502E36CA")]
    public interface INPVector2
    {
        [DispId(1)]
        object Yaw { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; }

        [DispId(2)]
        object Pitch { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; }

        [DispId(3)]
        object Roll { [DispId(3), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; }

        [DispId(4)]
        object X { [DispId(4), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; }

        [DispId(5)]
        object Y { [DispId(5), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; }

        [DispId(6)]
        object Z { [DispId(6), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; }

        /// <summary>
        /// The setter is marked In with Struct marshaling, so the assigned .NET value is packed
        /// into a VARIANT and passed only to the native side, not copied back.
        /// </summary>
        [DispId(10)]
        object dist01 { [DispId(10), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; [DispId(10), MethodImpl(MethodImplOptions.InternalCall)][param: In, MarshalAs(UnmanagedType.Struct)] set; }

        [DispId(11)]
        object dist02 { [DispId(11), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; [DispId(11), MethodImpl(MethodImplOptions.InternalCall)][param: In, MarshalAs(UnmanagedType.Struct)] set; }

        [DispId(12)]
        object dist12 { [DispId(12), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; [DispId(12), MethodImpl(MethodImplOptions.InternalCall)][param: In, MarshalAs(UnmanagedType.Struct)] set; }

        [DispId(13)]
        object distol { [DispId(13), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; [DispId(13), MethodImpl(MethodImplOptions.InternalCall)][param: In, MarshalAs(UnmanagedType.Struct)] set; }

        /// <summary>
        /// Tracking has only a getter, so unlike the dist values above it cannot be assigned from
        /// .NET.
        /// </summary>
        [DispId(14)]
        object Tracking { [DispId(14), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; }

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(50)]
        void Update([In, MarshalAs(UnmanagedType.Interface)] NPCamera pCamera, [In, MarshalAs(UnmanagedType.Interface)] NPCameraFrame pFrame);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(51)]
        void Reset();

        /// <summary>
        /// Returns an interface pointer wrapped as NPPoint; nPoint is passed by value, and the
        /// native object decides its valid range.
        /// </summary>
        [DispId(52)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        NPPoint GetPoint([In] int nPoint);
    }
}
