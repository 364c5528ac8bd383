/*
 * TabDaten holds state shared across tabs (last opened document and node, selected plate XML,
 * current program paths) and relays events raised by the tabs to its own subscribers. A tab passes
 * its own delegate field to a register method. Listeners then subscribe to TabDaten's events.
 */
using ZENLELIN.Utility.Datenmodell_VISI;
using System.Collections.Generic;
using System.IO;

namespace TabDatenSynchronisierer
{
    public delegate void NeueDateiErstelltHandler(SoftwareTabs senderTab, List<FileInfo> neueDateien);

    public delegate void XmlInEdmLinkGeöffnetHandler(string xmlFullFileName);

    public class TabDaten
    {
        public event NeueDateiErstelltHandler NeueDateiErstelltCallback;

        public event XmlInEdmLinkGeöffnetHandler XmlInEdmLinkGeöffnetCallback;

        public FileInfo ZuletztGeöffnetesDokument { get; set; }

        public object ZuletztGeöffneterKnoten { get; set; }

        public FileInfo XMLAusZuletztSelektrierterFormplatte { get; set; }

        public string CurrentPfadMessprogramme { get; set; }

        public string CurrentPfadFräsprogramme { get; set; }

        public string CurrentPfadErodierprogramme { get; set; }

        /// <summary>
        /// The parameter is passed by ref because delegates are immutable and += creates a new one,
        /// so only the caller's own field receives the relay. The lambda reads the event when
        /// invoked, so listeners added later still receive calls.
        /// </summary>
        public void registerNeueDateiCallback(ref NeueDateiErstelltHandler triggerEvent)
        {
            triggerEvent += (senderTab, neueDateien) => NeueDateiErstelltCallback?.Invoke(senderTab, neueDateien);
        }

        public void registerXmlGeöffnetCallback(ref XmlInEdmLinkGeöffnetHandler triggerEvent)
        {
            triggerEvent += xmlFullFileName => XmlInEdmLinkGeöffnetCallback?.Invoke(xmlFullFileName);
        }

        public bool DokumentIstImmernochOffen
        {
            get
            {
                // This is true only when a last document is recorded and the current VisiFile has
                // exactly the same full path, compared case-sensitively.
                return ZuletztGeöffnetesDokument != null && MyCurrentVisiFile.VisiFile != null && MyCurrentVisiFile.VisiFile.FullName.Equals(ZuletztGeöffnetesDokument.FullName);
            }
        }
    }
}
