/*
 * Defines a contract for components that gather text lines and hand them back as an array, plus
 * enums listing template kinds and control variants.
 */
using GlobalConfiguration;
using LandeVan.Config;

namespace LandeVan.Modell
{
    internal interface INCKomponent
    {
        string[] AlleZeilen();
        void AddZeile(string dieZeile);
    }
    public enum VorlagenArt { ProjektHeader, ProjektFooter, ToolCall, Rückstellung, Plane5Achs, Plane3Achs, ZyklenHeader, ZyklenFooter, PGMCall }
    public enum PPS { Heidenhain, Sinumerik, MillPlus, Alle }
}
