/*
 * Declares an empty dual COM interface and, under the same Guid, a coclass interface through which
 * new creates NPAviClass.
 */
using System;
using System.Runtime.InteropServices;

namespace QuataDor
{
    [Guid("D4AE2667-462B-4461-8D23-A06B5DA76DEE")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface INPAvi
    {
    }

    [Guid("D4AE2667-462B-4461-8D23-A06B5DA76DEE")]
    [CoClass(typeof(NPAviClass))]
    [ComImport]
    public interface NPAvi : INPAvi
    {
    }
}
