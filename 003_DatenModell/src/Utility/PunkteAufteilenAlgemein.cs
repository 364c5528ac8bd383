/*
 * Picks elements of Type 2 from a list and spreads division points along each one. The element's
 * length chooses between 0 and 2 to 6 equal segments. Only the inner points between segments are
 * returned, without the start and end points. Points are collected element by element in input
 * order.
 */
using System;
using System.Collections.Generic;
using VISICAD;

namespace DatenModell.Utility
{
    public class PunkteAufteilenAlgemein : PunktAufteilungsStrategie
    {
        /// <summary>
        /// Replaced with a new list on every call; the returned list is this same object.
        /// </summary>
        private List<VISIPoint> result;

        public List<VISIPoint> punkteAufteilen(List<VISIElement> elementListe)
        {
            result = new List<VISIPoint>();
            List<VISIElement> liniensammlung = findeAlleLinien(elementListe);
            foreach (var item in liniensammlung)
            {
                List<VISIPoint> punkteFuerLinie = berechnePunkteFuerEineLinie(item);
                result.AddRange(punkteFuerLinie.ToArray());
            }
            return result;
        }

        /// <summary>
        /// Elements shorter than 0.003 get no points at all; for example, a length of 0.05 gives 4
        /// segments and therefore 3 points.
        /// </summary>
        private List<VISIPoint> berechnePunkteFuerEineLinie(VISIElement item)
        {
            List<VISIPoint> punkte = new List<VISIPoint>();
            double länge = item.Length;
            int AnzahlSegmente = bestimmeAnzahlSegmente(länge);
            if(AnzahlSegmente == 0)
                return punkte;
            VISIPoint P1 = item.StartPoint;
            VISIPoint P2 = item.EndPoint;
            punkte = berechnePunkte(P1, P2, AnzahlSegmente);
            return punkte;
        }

        /// <summary>
        /// Steps from p1 along the unit direction by distance/segments and returns segments−1
        /// points. For example, p1 (0,0,0), p2 (0.12,0,0) and 6 segments give a step of 0.02 and
        /// points at x = 0.02, 0.04, 0.06, 0.08 and 0.10.
        /// </summary>
        private List<VISIPoint> berechnePunkte(VISIPoint p1, VISIPoint p2, int AnzahlSegmente)
        {
            List<VISIPoint> punkteZurückgeben = new List<VISIPoint>();
            ZENLELIN.BaseGeo.Vektor Richtungsvektor = new ZENLELIN.BaseGeo.Vektor(new ZENLELIN.BaseGeo.Punkt3D(p1.X, p1.Y, p1.Z), new ZENLELIN.BaseGeo.Punkt3D(p2.X, p2.Y, p2.Z));
            ZENLELIN.BaseGeo.Vektor normalizedRichtungsvektor = Richtungsvektor.getNormVector();
            double längeAbschnitt = Richtungsvektor.Betrag / AnzahlSegmente;
            int AnzahlSegmenteSchleifenwert = AnzahlSegmente - 1;
            VISIPoint berechnungsSchritte_Punkt = new VISIPoint();
            berechnungsSchritte_Punkt.Put(p1.X, p1.Y, p1.Z);
            for (int i = 1; i <= AnzahlSegmenteSchleifenwert; ++i)
            {
                double x = berechnungsSchritte_Punkt.X + längeAbschnitt * normalizedRichtungsvektor.CX;
                double y = berechnungsSchritte_Punkt.Y + längeAbschnitt * normalizedRichtungsvektor.CY;
                double z = berechnungsSchritte_Punkt.Z + längeAbschnitt * normalizedRichtungsvektor.CZ;
                berechnungsSchritte_Punkt.Put(x,y,z);
                // A clone is stored because the running point is reused and changed in the next
                // step.
                punkteZurückgeben.Add(berechnungsSchritte_Punkt.Clone());
            }
            return punkteZurückgeben;
        }

        /// <summary>
        /// Thresholds are checked from largest to smallest, so 0.1 and more gives 6 segments and
        /// exactly 0.06 gives 5.
        /// </summary>
        private int bestimmeAnzahlSegmente(double länge)
        {
            if (länge >= 0.1)
            {
                return 6;
            }
            else if (länge >= 0.06)
            {
                return 5;
            }
            else if (länge >= 0.04)
            {
                return 4;
            }
            else if (länge >= 0.02)
            {
                return 3;
            }
            else if (länge >= 0.003)
            {
                return 2;
            }
            return 0; //if nothin else
        }

        private List<VISIElement> findeAlleLinien(List<VISIElement> elementListe)
        {
            List<VISIElement> returnList = new List<VISIElement>();
            foreach (var item in elementListe)
            {
                if (item.Type == 2)
                {
                    returnList.Add(item);
                }
            }
            return returnList;
        }
    }
}
