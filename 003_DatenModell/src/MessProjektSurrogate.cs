using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using ZENLELIN.BaseGeo;
using ToleranzManager;

namespace DatenModell
{
    [Serializable]
    [XmlRootAttribute("MessProjekt")]
    public class MessProjektSurrogate
    {
        //Sonstige Daten
        public Int32 BodyID_Werkstück;
        public Double Werkstück_ZMax;
        public String WkfName;

        //Folgende Liste muss ich initialisieren, da ich immer einen Zugriff
        //auf eine Liste benötige, selbst wenn ich ein Objekt der Liste noch gar hinzugefügt habe
        [XmlArray("MesspunkteListe"), XmlArrayItem("Messpunkt")]
        public List<MessPunktSurrogate> MesspunkteListe = new List<MessPunktSurrogate>();


    }

    [Serializable]
    public class MessPunktSurrogate
    {
        public Punkt3D Flächenpunkt_Abs;
        public Vektor Normalenvektor_Abs;

        public Double Anfahrlänge;
        public Double Sicherheitsoffset;

        public String TasterName;
        public Double TasterRadius;

        public Toleranzfeld Toleranz;

        public String WorkplaneName;
        public Punkt3D WorkplaneOrigin;
        public Vektor WorkplaneVektor_XAxis;
        public Vektor WorkplaneVektor_YAxis;


    }


}
