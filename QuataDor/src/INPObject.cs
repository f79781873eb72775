/*
 * Declares two empty dual COM interfaces, INPObject and NPPoint, and a coclass interface through
 * which new NPObject creates NPObjectClass.
 */
using System;
using System.Runtime.InteropServices;

namespace QuataDor
{
    /// <summary>
    /// With no members declared, managed code can hold and pass it but call nothing on it directly.
    /// </summary>
    [Guid("64CF5E97-C3A9-4C41-B800-6B86E4888E0F")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface INPObject
    {
    }

    [Guid("64CF5E97-C3A9-4C41-B800-6B86E4888E0F")]
    [CoClass(typeof(NPObjectClass))]
    [ComImport]
    public interface NPObject : INPObject
    {
    }

    /// <summary>
    /// A point returned by the vectors' GetPoint.
    /// </summary>
    [Guid("9C849876-62D3-495B-9E20-7387CF61C8F6")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface NPPoint
    {
    }
}
