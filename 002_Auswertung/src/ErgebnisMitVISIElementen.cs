/*
 * Links one measurement result to the database keys of up to four VISI elements: a CAD actual
 * point, a CAD nominal point, a flag line and a text. Each key starts at -1, meaning no element is
 * recorded, and is set from outside through its property. highlightElemente switches the highlight
 * of the text element only. DeleteVISIElements removes all four elements and resets every key to
 * -1, so a later highlight call on the same object does nothing.
 */
using Messergebnisse;
using System;
using static ZENLELIN.Utility.Datenmodell_VISI.MyVisiObjects;

namespace Auswertung
{
    public class ErgebnisMitVISIElementen
    {
        private Ergebnis ergebnis;
        /// <summary>
        /// -1 is the sentinel for a key with no element; highlightElemente checks for it before
        /// touching the database.
        /// </summary>
        private Int32 dbKeyFähnchenLinie = -1;
        private Int32 dbKeyText = -1;
        private Int32 dbKeyCADIstPunkt = -1;
        private Int32 dbKeyCADSollPunkt = -1;

        public ErgebnisMitVISIElementen(Ergebnis ergebnis)
        {
            this.ergebnis = ergebnis;
        }

        public int DbKeyFähnchenLinie
        {
            get
            {
                return dbKeyFähnchenLinie;
            }

            set
            {
                dbKeyFähnchenLinie = value;
            }
        }

        public int DbKeyText
        {
            get
            {
                return dbKeyText;
            }

            set
            {
                dbKeyText = value;
            }
        }

        public int DbKeyCADIstPunkt
        {
            get
            {
                return dbKeyCADIstPunkt;
            }

            set
            {
                dbKeyCADIstPunkt = value;
            }
        }

        public int DbKeyCADSollPunkt
        {
            get
            {
                return dbKeyCADSollPunkt;
            }

            set
            {
                dbKeyCADSollPunkt = value;
            }
        }

        public Ergebnis Ergebnis
        {
            get
            {
                return this.ergebnis;
            }

            set
            {
                this.ergebnis = value;
            }
        }

        /// <summary>
        /// Points the work key at the text element, then passes 1 to HighLight when an is true and
        /// 0 when it is false. Nothing happens while the text key is still -1, and the other three
        /// keys are never highlighted.
        /// </summary>
        public void highlightElemente(bool an)
        {
            if (an)
            {
                if (dbKeyText != -1)
                {
                    // HighLight and DeleteElement take no key argument, so WorkDBKey must be set
                    // first to choose the element they act on.
                    MyDB.WorkDBKey = dbKeyText;
                    MyDB.HighLight(1);
                }
            }
            else
            {
                if (dbKeyText != -1)
                {
                    MyDB.WorkDBKey = dbKeyText;
                    MyDB.HighLight(0);
                }
            }
        }

        /// <summary>
        /// Each delete has its own try, so a failing delete does not stop the remaining ones. Each
        /// key is reset to -1 even when its delete threw.
        /// </summary>
        public void DeleteVISIElements()
        {
            try
            {
                MyDB.WorkDBKey = dbKeyCADIstPunkt;
                MyDB.DeleteElement();
            }
            catch { }
            dbKeyCADIstPunkt = -1;
            try
            {
                MyDB.WorkDBKey = dbKeyCADSollPunkt;
                MyDB.DeleteElement();
            }
            catch { }
            dbKeyCADSollPunkt = -1;
            try
            {
                MyDB.WorkDBKey = dbKeyFähnchenLinie;
                MyDB.DeleteElement();
            }
            catch { }
            dbKeyFähnchenLinie = -1;
            try
            {
                MyDB.WorkDBKey = dbKeyText;
                MyDB.DeleteElement();
            }
            catch { }
            dbKeyText = -1;
        }

        public override string ToString()
        {
            return ergebnis.ToString();
        }
    }
}
