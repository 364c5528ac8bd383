using VISICAD;

namespace ZENLELIN.Utility.Datenmodell_VISI
{
    public static class MyVisiObjects
    {
        #region Variablen
        private static VISIApplication appl;
        private static VISIDatabase db;
        private static VISIAssemblyManager asm;
        private static VISIExport exp;
        private static VISISolidFactory sf;
        private static VISIPick pick;

        #endregion

        #region Eigenschaften

        /// <summary>
        /// Holt ein Objekt auf die VISI-Application.
        /// </summary>
        public static VISIApplication MyAppl
        {
            get
            {
                if (appl == null)
                {
                    appl = new VISIApplication();
                    appl.Visible = 1;
                }
                return appl;
            }
        }
        /// <summary>
        /// Holt ein Objekt auf die aktuelle VISI-Datenbasis.
        /// </summary>
        public static VISIDatabase MyDB
        {
            get
            {
                if (db == null)
                    db = new VISIDatabase();
                return db;
            }
        }

        /// <summary>
        /// Gibt das Assembly-Manager-Objekt zurück.
        /// </summary>
        public static VISIAssemblyManager MyAsm
        {
            get
            {
                if (asm == null)
                    { asm = new VISIAssemblyManager(); }
        
                return asm;
            }
        }
        /// <summary>
        /// Gibt das Exportmanager-Objekt zurück.
        /// </summary>
        public static VISIExport MyExp
        {
            get
            {
                if (exp == null)
                { exp = new VISIExport(); }
                
                return exp;
            }
        }
        /// <summary>
        /// Holt die Eigenschaft auf das SolidFactory-Objekt.
        /// </summary>
        public static VISISolidFactory MySolidFactory
        {
            get
            {
                if (sf == null)
                {
                    sf = new VISISolidFactory();
                }
                return sf;
            }
        }

        /// <summary>
        /// Holt die Eigenschaft auf das Picker-Objekt.
        /// </summary>
        public static VISIPick MyPick
        {
            get
            {
                if (pick == null)
                    pick = new VISIPick();
                return pick;
            }
        }

        /// <summary>
        /// Zählt die Solids die sich derzeit im VISI Speicher befinden.
        /// </summary>
        public static int countAllSolidsInMyAppl
        {
            get
            {
                MySolidFactory.ReadAllSolids();
                return MySolidFactory.ResultList.Count;
            }
        }
        #endregion
    }
}
