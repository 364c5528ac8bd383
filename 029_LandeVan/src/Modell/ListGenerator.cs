using System;
using System.Collections.Generic;

namespace LandeVan.Modell
{
    /// <summary>
    /// Setzt die Komponenten des Projektes in der Reihenfolge der Operationen zusammen:
    /// Komponenten aus dem eingelesenen NC-Programm bleiben an ihrer Stelle,
    /// vor jeder Operation wird die Arbeitsebene und das Werkzeug aufgerufen, wenn sie wechseln,
    /// und vor einem solchen Wechsel hinter einem Werkzeug die Standard-Rückstellung eingefügt.
    /// </summary>
    static class ListGenerator
    {
        public static List<INCKomponent> generateList(Projekt p)
        {
            List<INCKomponent> liste = new List<INCKomponent>();
            INCKomponent[] ausNCCode = p.KomponentenlisteOriginalAusNCCode;
            WorkPlaneKomponente aktuelleWorkplane = p.ProjektNullpunkt;
            Werkzeug aktuellesWerkzeug = null;
            int nächsteAusNCCode = 0;

            foreach (Operation op in p.AlleOperationen)
            {
                int indexAusNCCode = Array.IndexOf(ausNCCode, op);
                for (; nächsteAusNCCode <= indexAusNCCode; nächsteAusNCCode++)
                {
                    INCKomponent komp = ausNCCode[nächsteAusNCCode];
                    if (komp is Operation && komp != op) continue; //gelöschte oder später folgende Operation
                    if (komp is WorkPlaneKomponente) aktuelleWorkplane = komp as WorkPlaneKomponente;
                    if (komp is Werkzeug) aktuellesWerkzeug = komp as Werkzeug;
                    if (komp != op) liste.Add(komp);
                }

                bool neueWorkplane = op.BrauchtPlaneCall && op.WorkplaneDerOP != null && !op.WorkplaneDerOP.Equals(aktuelleWorkplane);
                bool neuesWerkzeug = op.BrauchtTool && op.WerkzeugDerOP != null && !op.WerkzeugDerOP.Equals(aktuellesWerkzeug);
                if ((neueWorkplane || neuesWerkzeug) && aktuellesWerkzeug != null)
                {
                    liste.Add(p.ladeStandartRückstellung());
                }
                if (neueWorkplane)
                {
                    aktuelleWorkplane = op.WorkplaneDerOP;
                    liste.Add(aktuelleWorkplane);
                }
                if (neuesWerkzeug)
                {
                    aktuellesWerkzeug = op.WerkzeugDerOP;
                    liste.Add(aktuellesWerkzeug);
                }
                liste.Add(op);
            }

            for (; nächsteAusNCCode < ausNCCode.Length; nächsteAusNCCode++)
            {
                if (!(ausNCCode[nächsteAusNCCode] is Operation)) liste.Add(ausNCCode[nächsteAusNCCode]);
            }
            return liste;
        }
    }
}
