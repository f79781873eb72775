using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace QuataDor
{
    /// <summary>
    /// The list of attached cameras: Enum fills it, and For Each walks it through IEnumerable.
    /// </summary>
    [Guid("9C932304-5996-48DB-BDD9-B5FBD04756A2")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface INPCameraCollection : IEnumerable
    {
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Enum();
    }

    [Guid("9C932304-5996-48DB-BDD9-B5FBD04756A2")]
    [CoClass(typeof(NPCameraCollectionClass))]
    [ComImport]
    public interface NPCameraCollection : INPCameraCollection, _INPCameraCollectionEvents_Event
    {
    }

    /// <summary>
    /// The collection's event source; the program subscribes to none of its events.
    /// </summary>
    [ComVisible(false)]
    public interface _INPCameraCollectionEvents_Event
    {
    }
}
