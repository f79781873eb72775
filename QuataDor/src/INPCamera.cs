using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace QuataDor
{
    /// <summary>
    /// The camera's dual interface; NPCameraClass implements these members with the same DispIds.
    /// </summary>
    [Guid("8B52044A-3026-4C96-8F86-C12271CEC17D")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface INPCamera
    {
        [DispId(50)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Start();

        [DispId(51)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Stop();

        [DispId(52)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Open();

        [DispId(53)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Close();

        [DispId(54)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetLED([In] int lLED, [In] bool fOn);

        [DispId(55)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        NPCameraFrame GetFrame([In] int lTimeout);

        [DispId(56)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DrawFrame([MarshalAs(UnmanagedType.Interface), In] NPCameraFrame pFrame, [In] int hwnd);

        [DispId(59)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetOption([In] int lOption, [MarshalAs(UnmanagedType.Struct), In] object Val);
    }

    /// <summary>
    /// The coclass interface that callers hold a camera by.
    /// </summary>
    [Guid("8B52044A-3026-4C96-8F86-C12271CEC17D")]
    [CoClass(typeof(NPCameraClass))]
    [ComImport]
    public interface NPCamera : INPCamera, _INPCameraEvents_Event
    {
    }

    /// <summary>
    /// The camera's event source; the program subscribes to none of its events.
    /// </summary>
    [ComVisible(false)]
    public interface _INPCameraEvents_Event
    {
    }
}
