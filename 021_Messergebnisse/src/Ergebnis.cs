/*
 * Holds one measured point against its nominal point and derives the deviation used for tolerance
 * checks. The constructor accepts the measured point either as probe-ball centre or as surface
 * contact point, computes the other one from the surface vector and probe radius, and stores the
 * vector from surface point to nominal point. The signed deviation, the tolerance verdict,
 * MaximaleGenauigkeit and ToString are computed on every read from the stored fields.
 */
using System;
using System.Runtime.Serialization;

using ZENLELIN.BaseGeo;

namespace Messergebnisse
{
    /// <summary>
    /// DataContractSerializer runs neither constructors nor field initializers, so a deserialized
    /// instance gets every field from the stored data and skips the argument checks.
    /// </summary>
    [DataContract]
    public class Ergebnis
    {
        [DataMember]
        private ZENLELIN.BaseGeo.Punkt3D istPunktFläche, istPunktTastermitte, sollPunkt;

        [DataMember]
        private ZENLELIN.BaseGeo.Vektor flächenVektorVomMesspunkt, vektorIstPunktFlächeZuSollPunkt = new ZENLELIN.BaseGeo.Vektor(0,0,0);

        [DataMember]
        private Double obereToleranz, untereToleranz;

        [DataMember]
        private Double tasterRadius = 1;

        public Ergebnis(ZENLELIN.BaseGeo.Punkt3D istP, ZENLELIN.BaseGeo.Punkt3D sollP, Boolean istPunktIstTastermitte, Double ToleranzOben, Double ToleranzUnten, ZENLELIN.BaseGeo.Vektor Flächenvektor, Double Tasterradius)
        {
            sollPunkt = sollP;
            flächenVektorVomMesspunkt = Flächenvektor;
            obereToleranz = ToleranzOben;
            untereToleranz = ToleranzUnten;
            tasterRadius = Tasterradius;

            // These checks run after the fields are assigned but before any geometry is computed.
            // Their ArgumentExceptions are thrown directly, not wrapped by the catch below.
            if (flächenVektorVomMesspunkt.Betrag == 0)
                throw new ArgumentException("Ungültiger Flächenvektor!");
            if (ToleranzOben < ToleranzUnten)
                throw new ArgumentException("Falsche Toleranzen. Obere Toleranz muss >= untere Toleranz sein!");

            try
            {
                // Istpunkt ist die Tastermitte, der Flächenpunkt liegt um den Tasterradius entgegen dem Flächenvektor
                if (istPunktIstTastermitte)
                {
                    istPunktTastermitte = istP;
                    // Example: centre (10, 5, 3), surface vector (0, 0, 1) and radius 2 give
                    // surface point (10, 5, 1). The offset is the vector components times the
                    // radius, so its length equals the radius only for a unit vector.
                    Double istPunktFlächeX = istPunktTastermitte.X + flächenVektorVomMesspunkt.CX * tasterRadius * -1;
                    Double istPunktFlächeY = istPunktTastermitte.Y + flächenVektorVomMesspunkt.CY * tasterRadius * -1;
                    Double istPunktFlächeZ = istPunktTastermitte.Z + flächenVektorVomMesspunkt.CZ * tasterRadius * -1;

                    istPunktFläche = new Punkt3D(istPunktFlächeX, istPunktFlächeY, istPunktFlächeZ);
                }

                // Istpunkt liegt auf der Fläche, die Tastermitte liegt um den Tasterradius in Richtung des Flächenvektors
                else
                {
                    istPunktFläche = istP;
                    Double istPunktTastermitteX = istPunktFläche.X + flächenVektorVomMesspunkt.CX * tasterRadius;
                    Double istPunktTastermitteY = istPunktFläche.Y + flächenVektorVomMesspunkt.CY * tasterRadius;
                    Double istPunktTastermitteZ = istPunktFläche.Z + flächenVektorVomMesspunkt.CZ * tasterRadius;

                    istPunktTastermitte = new Punkt3D(istPunktTastermitteX, istPunktTastermitteY, istPunktTastermitteZ);
                }

                vektorIstPunktFlächeZuSollPunkt = new ZENLELIN.BaseGeo.Vektor(istPunktFläche, sollPunkt);
            }
            catch(Exception ex)
            {
                // Any exception from the point arithmetic or the Vektor construction is rethrown
                // as ArgumentException, with the original kept as InnerException.
                throw new ArgumentException("Die nötigen Berechnungen konnten mit diesen Daten nicht ausgeführt werden.", ex);
            }
        }

        public double TasterRadius
        {
            get { return tasterRadius; }
        }

        public Punkt3D IstPunktFläche
        {
            get { return istPunktFläche; }
        }

        public Punkt3D IstPunktTastermitte
        {
            get { return istPunktTastermitte; }
        }

        public Punkt3D SollPunkt
        {
            get { return sollPunkt; }
        }

        public Vektor FlächenVektor
        {
            get { return flächenVektorVomMesspunkt; }
        }

        public Vektor VektorIstPunktFlächeZuSollpunkt
        {
            get { return vektorIstPunktFlächeZuSollPunkt; }
        }

        public Vektor VektorIstPunktTastermitteZuSollpunkt
        {
            get { return new Vektor(istPunktTastermitte, sollPunkt); }
        }

        public Double AbstandIstPunktFlächeZumSollPunktAlsBetrag
        {
            get { return vektorIstPunktFlächeZuSollPunkt.Betrag; }
        }

        public Double AbweichungIstPunktFlächeZumSollPunktMitVorzeichen
        {
            get
            {
                double winkel = 0;
                winkel = Vektor.getWinkelVectVect(flächenVektorVomMesspunkt, vektorIstPunktFlächeZuSollPunkt);

                // The angle is compared with 90 as degrees, and 90 or more gives a positive sign.
                // Example: vector (0,0,1), surface point at z=0 and nominal at z=-0.1 give +0.1. A
                // nominal at z=+0.1 gives -0.1.
                if (winkel >= 90)
                {
                    return vektorIstPunktFlächeZuSollPunkt.Betrag;
                }
                else
                {
                    return vektorIstPunktFlächeZuSollPunkt.Betrag * -1;
                }
            }
        }

        public Double ToleranzOben
        {
             get { return obereToleranz;}
        }

        public Double ToleranzUnten
        {
            get { return untereToleranz; }
        }

        public Boolean IstInToleranz
        {
            get
            {
                Double abweichung = AbweichungIstPunktFlächeZumSollPunktMitVorzeichen;

                // Both bounds are inclusive, so a deviation exactly equal to ToleranzUnten or
                // ToleranzOben counts as in tolerance.
                if (abweichung < untereToleranz) return false;
                if (abweichung > obereToleranz) return false;

                return true;
            }
        }

        public Double MaximaleGenauigkeit
        {
            get
            {
                Double vektorIstPunktFlächeZuSollpunkt = vektorIstPunktFlächeZuSollPunkt.Betrag;
                // Example with vector (0,0,1), radius 1 and surface point (0,0,0): nominal
                // (0,0,-0.5) compares 0.5 with 1.5−1, giving 0. Nominal (1,0,0) compares 1 with
                // √2−1 ≈ 0.414, giving 0.586.
                Double vektorIstPunktOhneKugelzuSollpunkt = VektorIstPunktTastermitteZuSollpunkt.Betrag - tasterRadius;

                Double diff = vektorIstPunktFlächeZuSollpunkt - vektorIstPunktOhneKugelzuSollpunkt;
                diff = Math.Abs(diff);
                return diff;
            }
        }

        public override string ToString()
        {
            // The deviation is rounded half away from zero to four decimals, so -0.123456 shows as
            // -0.1235. Concatenation formats it with the current culture, which decides the
            // decimal separator.
            return "Abweichung " + Math.Round(AbweichungIstPunktFlächeZumSollPunktMitVorzeichen, 4, MidpointRounding.AwayFromZero);
        }
    }
}
