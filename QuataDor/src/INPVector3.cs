/*
 * Declares a dual COM interface with only the Update, Reset and GetPoint members of INPVector2,
 * under the same dispatch IDs 50 to 52. It has no properties, so GetPoint is its only way to read
 * anything back.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace QuataDor
{
    [TypeLibType(TypeLibTypeFlags.FDual|TypeLibTypeFlags.FDispatchable)]
    [Guid("9124C9AA-9296-4E89-973D-4F3C502E36CA")]
    [ComImport]
    public interface INPVector3
    {
        [DispId(50)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Update([MarshalAs(UnmanagedType.Interface), In] NPCamera pCamera, [MarshalAs(UnmanagedType.Interface), In] NPCameraFrame pFrame);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(51)]
        void Reset();

        [DispId(52)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        NPPoint GetPoint([In] int nPoint);
    }
}
