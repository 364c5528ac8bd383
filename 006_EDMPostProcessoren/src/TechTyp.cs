using System.Xml.Serialization;

namespace EDM_PostProcessoren
{
    /// <summary>
    /// Represents the different available technologies
    /// </summary>
    enum TechTyp
    {
        Schruppen = 1,
        Vorschlichten = 2,
        Schlichten = 3,
        Polieren = 4
    }
}
