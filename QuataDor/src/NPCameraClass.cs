/*
 * Wraps a creatable COM camera object whose methods all run natively; the .NET side declares only
 * their dispatch IDs and how arguments are marshaled. Frames come out of GetFrame or GetFrameById
 * as NPCameraFrame interface pointers and go back in through DrawFrame and GetFrameImage. The
 * blocking-mask calls clear, enable, edit, read or replace a mask held by the native object.
 * Events from the source interface listed on the class reach .NET handlers through
 * _INPCameraEvents_Event.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace QuataDor
{
    /// <summary>
    /// The source interface name is written as a null-separated list ending in a double null, which
    /// is the form this attribute expects.
    /// </summary>
    [ComSourceInterfaces("QuataDor._INPCameraEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("77686C4C-8402-42CE-ADF2-913B53E0A25B")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class NPCameraClass : INPCamera, NPCamera, _INPCameraEvents_Event
    {
        [DispId(50)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Start();

        [DispId(51)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Stop();

        [DispId(52)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Open();

        [DispId(53)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Close();

        [DispId(54)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetLED([In] int lLED, [In] bool fOn);

        [DispId(55)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern NPCameraFrame GetFrame([In] int lTimeout);

        /// <summary>
        /// hwnd is declared as a 32-bit int, so a window handle held in an IntPtr has to be
        /// narrowed to fit.
        /// </summary>
        [DispId(56)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void DrawFrame([MarshalAs(UnmanagedType.Interface), In] NPCameraFrame pFrame, [In] int hwnd);

        [DispId(57)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void ResetTrackedObject();

        [DispId(58)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object GetOption([In] int lOption);

        [DispId(59)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetOption([In] int lOption, [MarshalAs(UnmanagedType.Struct), In] object Val);

        [DispId(60)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern NPCameraFrame GetFrameById([In] int Id);

        /// <summary>
        /// Buffer is passed by reference to its first byte, so the caller passes the first element
        /// of a byte array and the native code writes the image from that address on. The array
        /// must be large enough for the image that the width, height, span and bit depth arguments
        /// describe.
        /// </summary>
        [DispId(61)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void GetFrameImage([MarshalAs(UnmanagedType.Interface), In] NPCameraFrame pFrame, [In] int PixelWidth, [In] int PixelHeight, [In] int ByteSpan, [In] int BitsPerPixel, [In] ref byte Buffer);

        [DispId(62)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetVideo([In] bool fOn);

        [DispId(63)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void ClearBlockingMask();

        [DispId(64)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void EnableBlockingMask();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(65)]
        public virtual extern void DisableBlockingMask();

        [DispId(66)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void AddBlockingRectangle([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(67)]
        public virtual extern void RemoveBlockingRectangle([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

        /// <summary>
        /// BufferSize tells the native side how many bytes follow the referenced Buffer byte, so it
        /// must not exceed the length of the array whose first element is passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(68)]
        public virtual extern void GetBlockingMask([In] ref byte Buffer, [In] int BufferSize);

        [DispId(69)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetBlockingMask([In] ref byte Buffer, [In] int BufferSize);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(70)]
        public virtual extern void UpdateBlockingMask();
    }
}
