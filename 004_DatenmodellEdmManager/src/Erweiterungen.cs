/*
 * Extension methods that climb the Parent chain Projekt, Formplatte, LogElektrode, PhysElektrode,
 * EleExemplar using direct casts. A node placed under an unexpected type throws
 * InvalidCastException, and multi-step lookups throw NullReferenceException when an intermediate
 * parent is null.
 */
using System.Windows;

namespace Datenmodell_EdmManager
{
    public static class Erweiterungen
    {
        public static Projekt getProjekt(this Formplatte formplatte)
        {
            return (Projekt)formplatte.Parent;
        }

        public static Projekt getProjekt(this EleExemplar ele)
        {
            // From an exemplar this goes three levels up to the Formplatte and one more to the
            // Projekt.
            return (Projekt)getFormPlatte(ele).Parent;
        }

        public static Projekt getProjekt(this LogElektrode LogEle)
        {
            return (Projekt)getFormPlatte(LogEle).Parent;
        }

        public static Projekt getProjekt(this PhysElektrode PhysEle)
        {
            return (Projekt)getFormPlatte(PhysEle).Parent;
        }

        public static PhysElektrode getPhysElektrode(this EleExemplar ele)
        {
            return (PhysElektrode)ele.Parent;
        }

        public static LogElektrode getLogischeElektrode(this EleExemplar ele)
        {
            // Two steps up: from the exemplar to its physical electrode, then to the logical
            // electrode.
            return (LogElektrode)getPhysElektrode(ele).Parent;
        }

        public static LogElektrode getLogischeElektrode(this PhysElektrode physEle)
        {
            return (LogElektrode)physEle.Parent;
        }

        public static Formplatte getFormPlatte(this EleExemplar ele)
        {
            return (Formplatte)getLogischeElektrode(ele).Parent;
        }

        public static Formplatte getFormPlatte(this LogElektrode LogEle)
        {
            return (Formplatte)LogEle.Parent;
        }

        public static Formplatte getFormPlatte(this PhysElektrode PhysEle)
        {
            return (Formplatte)getLogischeElektrode(PhysEle).Parent;
        }
    }
}
