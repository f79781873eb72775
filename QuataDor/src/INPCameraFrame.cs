/*
 * Declares a dual COM interface for a camera frame with the single method Free, and a coclass
 * interface bound to NPCameraFrameClass.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace QuataDor
{
    /// <summary>
    /// One frame from a camera; Free hands it back.
    /// </summary>
    [Guid("367497F0-85E2-4BD9-A93D-8C5E09B74723")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface INPCameraFrame
    {
        /// <summary>
        /// Dispatched by DispId 50, so the number must match the COM server's.
        /// </summary>
        [DispId(50)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Free();
    }

    [Guid("367497F0-85E2-4BD9-A93D-8C5E09B74723")]
    [CoClass(typeof(NPCameraFrameClass))]
    [ComImport]
    public interface NPCameraFrame : INPCameraFrame
    {
    }
}
