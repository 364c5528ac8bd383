/*
 * Declares the callback type that receives a WorkPlaneKomponente to activate, and the interface a
 * measuring-cycle manager implements: filling a context menu, toggling quick picking, fetching a
 * zero point operation and accepting that callback.
 */
using DatenModell;
using ZENLELIN.BaseGeo;
using ZENLELIN.Utility;
using ZENLELIN.Utility.Datenmodell_VISI;
using System.Windows.Controls;
using System.Windows.Forms;
using LandeVan.Modell;

namespace LandeVan
{
    public delegate void AktiviereVisiWorkplane(WorkPlaneKomponente komponente);

    internal interface IMessZyklusVerwaltung
    {
        void erzeugeContextMenuItems(ItemsControl contextMenu);
        void setPickerDF_Schnellselektion(bool aktiv);
        Modell.Operation holeNullPunktAusTabelle();
        AktiviereVisiWorkplane MyAktiviereVisiWorkplane { set; }
    }
}
