/*
 * Declares a COM type-library enum of field identifiers for the VISICAD interop. Its values are
 * sparse, such as 47 followed by 65, so each number must match the library exactly and must not be
 * renumbered in sequence.
 */
using System;
using System.Runtime.InteropServices;

namespace VISICAD
{
    [TypeLibType(4160)]
    [Guid("ed52f103-2cb3-11d0-8c6f-00aa0048e5cc")]
    public enum VDC_AM_FIELDS
    {
        AM_DESCRIPTION = 37,
        AM_MATERIAL = 38,
        AM_TREATMENT = 39,
        AM_SHAPE = 43,
        AM_DIMENSIONS = 44,
        AM_STOCK = 45,
        AM_OVERSIZE = 46,
        AM_ORIGIN = 47,
        AM_SUPPLIER = 65,
        AM_PRICE = 71,
        AM_CODE = 72,
        AM_X_POSITION = 177,
        AM_Y_POSITION = 178,
        AM_Z_POSITION = 179,
        AM_ROTATION = 180,
        AM_NOTE = 214,
        AM_ROUGH = 337,
        AM_SEMIFINISH = 338,
        AM_FINISH = 339
    }
}
