/*
 * Four ElektrodenTyp values numbered 1 to 4; 0 matches none.
 */
namespace Datenmodell_EdmManager
{
    public enum ElektrodenTyp
    {
        Schruppen = 1,
        Vorschlichten = 2,
        Schlichten = 3,
        Polieren = 4
    }
}
