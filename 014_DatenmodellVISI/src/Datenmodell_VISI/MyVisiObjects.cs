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
                    Type t = Type.GetTypeFromCLSID(new Guid("FC9DA725-3CDD-11D0-8C8F-00AA0048E5CC"));
                    appl = (VISIApplication)Activator.CreateInstance(t);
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
                    Type t = Type.GetTypeFromCLSID(new Guid("3EF091F2-2E86-11D0-8C72-00AA0048E5CC"));
                    db = (VISIDatabase)Activator.CreateInstance(t);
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
                    Type t = Type.GetTypeFromCLSID(new Guid("EB686665-6148-4FD8-9894-1A8696BF5473"));
                    asm = (VISIAssemblyManager)Activator.CreateInstance(t);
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
                    Type t = Type.GetTypeFromCLSID(new Guid("BFB533F1-C260-11D2-8A05-0080C8F27E9D"));
                    exp = (VISIExport)Activator.CreateInstance(t);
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
                    Type t = Type.GetTypeFromCLSID(new Guid("36528AC4-73CC-11D0-8CCD-00AA0048E5CC"));
                    sf = (VISISolidFactory)Activator.CreateInstance(t);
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
                    Type t = Type.GetTypeFromCLSID(new Guid("64BF3EC4-381B-11D0-8C86-00AA0048E5CC"));
                    pick = (VISIPick)Activator.CreateInstance(t);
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
