/*
 * Collects electrode exemplars by walking the data model downward: project, Formplatte, logical
 * electrode, physical electrode, exemplar. The result keeps this nesting order, which becomes the
 * row order of the reports.
 */
using Datenmodell_EdmManager;
using System.Collections.Generic;
using System.Linq;

namespace ReportFunktionen
{
    public static class Reporter
    {


        public static EleExemplar[] getAlleEleExemplareFürEinProjekt(Projekt dasProjekt)
        {
            List<EleExemplar> gefundeneExemplare = new List<EleExemplar>();
            foreach (Formplatte oneFp in dasProjekt.AlleFormplatten)
            {
                foreach (LogElektrode oneLog in oneFp.AlleLogischenElektroden)
                {
                    foreach (PhysElektrode onePhys in oneLog.AllePhysEles)
                    {
                        foreach (EleExemplar oneExe in onePhys.AlleElektrodenExemplare)
                        {
                            gefundeneExemplare.Add(oneExe);
                        }
                    }
                }
            }
            // Returns a new array, and a project without exemplars gives an empty array, not null.
            return gefundeneExemplare.ToArray();
        }

        public static EleExemplar[] getAlleEleExemplare(DB dieDatenbank)
        {
            List<EleExemplar> gefundeneExemplare = new List<EleExemplar>();
            // Concatenates the per-project arrays in alleProjekte order; with no projects the
            // result is an empty array.
            foreach (Projekt oneProjekt in dieDatenbank.alleProjekte)
            {
                EleExemplar[] neueExemplare = getAlleEleExemplareFürEinProjekt(oneProjekt);
                gefundeneExemplare.AddRange(neueExemplare);
            }
            return gefundeneExemplare.ToArray();
        }

    }
}
