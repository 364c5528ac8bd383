/*
 * Work states with fixed values 1 to 6; 0 matches no member.
 */
namespace Datenmodell_EdmManager
{
    public enum AktuellerStatus
    {
        InVorbereitung = 1,
        InArbeit = 2,
        Erledigt = 3,
        Unterbrochen = 4,
        Nacharbeit = 5,
        ImWerkzeugkasten = 6
    }
}
