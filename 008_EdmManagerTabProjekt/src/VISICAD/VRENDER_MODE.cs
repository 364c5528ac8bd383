/*
 * Declares the interop enum of render modes, numbered 0 to 10 without gaps. The integer values
 * cross the COM boundary, so they must stay exactly as listed.
 */
using System;
using System.Runtime.InteropServices;

namespace VISICAD
{
    [TypeLibType(4160)]
    [Guid("ed52f103-2cb3-11d0-8c6f-00aa0048e5cc")]
    public enum VRENDER_MODE
    {
        VRM_UNKNOWN = 0,
        VRM_WIREFRAME = 1,
        VRM_HIDDEN_LINES = 2,
        VRM_HIDDEN_LINES_IN_STYLE = 3,
        VRM_SHADING_FLAT = 4,
        VRM_SHADING_GOUREAUD = 5,
        VRM_FACET_MESH = 6,
        VRM_TRANSPARENT = 7,
        VRM_SHADING_GOUREAUD_LINE = 8,
        VRM_TRANSPARENT_LINE = 9,
        VRM_HIDDEN_LINES_FAST = 10
    }
}
