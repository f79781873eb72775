/*
 * Declares an empty dual COM interface and, under the same Guid, a coclass interface through which
 * new creates NPSmoothingClass.
 */
using System;
using System.Runtime.InteropServices;

namespace QuataDor
{
    [Guid("51407ECF-3D75-4BBC-944A-2251FD8A78D5")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface INPSmoothing
    {
    }

    [Guid("51407ECF-3D75-4BBC-944A-2251FD8A78D5")]
    [CoClass(typeof(NPSmoothingClass))]
    [ComImport]
    public interface NPSmoothing : INPSmoothing
    {
    }
}
