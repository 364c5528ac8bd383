using System;

using VISICAD;


namespace Datenmodell_VISI
{
    /// <summary>
    /// Klasse stellt die 6 wichtigsten VISI-Objekte zur Verfügung
    /// </summary>
    public static class MyVisiObjects
    {
        /// <summary>
        /// Hauptobjekt VISI-Applikation
        /// </summary>
        static VISIApplication appl;

        /// <summary>
        /// Datenbankobjekt
        /// </summary>
        static VISIDatabase db;

        /// <summary>
        /// Assemblygruppenobjekt
        /// </summary>
        static VISIAssemblyManager asm;

        /// <summary>
        /// Exportierobjekt
        /// </summary>
        static VISIExport exp;

        /// <summary>
        /// Objekt zum Erstellen von Solids (neu oder durch Import)
        /// </summary>
        static VISISolidFactory sf;

        /// <summary>
        /// Pickobjekt ist für die abtast Methode des Systems zuständig
        /// </summary>
        static VISIPick pick;

        /// <summary>
        /// zur Zeit aktuelle. Applikation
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
        /// zur Zeit aktuelle Datenbank.
        /// </summary>
        public static VISIDatabase MyDB
        {
            get
            {
                if (db == null)
                {
                    db = new VISIDatabase();
                }

                return db;
            }
        }

        /// <summary>
        /// zur Zeit aktuelle Volumkörper Assemblyay
        /// </summary>
        public static VISIAssemblyManager MyAsm
        {
            get
            {
                if (asm == null)
                {
                    asm = new VISIAssemblyManager();
                }
                return asm;
            }
        }

        /// <summary>
        /// zur Zeit aktuelle exportobjekte
        /// </summary>
        public static VISIExport MyExp
        {
            get 
            {
                if (exp == null)
                {
                    exp = new VISIExport();
                }
                return exp;
            }
        }

        /// <summary>
        /// zur Zeit aktuelle Solid Factory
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
        /// zur Zeit aktuelles Pickobjekt
        /// </summary>
        public static VISIPick MyPick
        {
            get 
            {
                if (pick == null)
                {
                    pick = new VISIPick();
                }
                return pick;
            }

        }

        public static int countAllSolidsInMyAppl
        {
            get 
            {
                MySolidFactory.ReadAllSolids();
                return MySolidFactory.ResultList.Count;
            }
        }


    }
}
