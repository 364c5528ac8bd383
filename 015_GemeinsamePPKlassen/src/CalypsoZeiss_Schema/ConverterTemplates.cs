/*
 * Enumerates four converter template identifiers, three named for ZEISS preset, quality and
 * preset-quality conversions.
 */
using GemeinsamePP_Klassen.CalypsoZeiss_Schema;

namespace GemeinsamePP_Klassen.CalypsoZeiss_Schema
{
    public enum ConverterTemplates
    {
        PointsFromXML_ZEISS_Preset,
        PointsFromXML_ZEISS_Quality,
        PointsFromXML_ZEISS_PresetQuality,
        IT_ConverterTemplates
    }
}
