using System;
using System.Runtime.Serialization;

namespace ZENLELIN.BaseGeo
{
    /// <summary>
    /// Ein Vektor im 3D. Der Vektor hat tatsächlich aber auch einen Ursprungspunkt, der dann immer der (0|0|0) ist.
    /// Tatsächlich ist aber die Information "wohin" interessant. Die Orts-Informationen des Vektors (also wo angefangen wird)
    /// ist eher uninteressant.
    /// </summary>
    [DataContract]
    public class Vektor
    {
        [DataMember]
        private double _cx;
        [DataMember]
        private double _cy;
        [DataMember]
        private double _cz;

        /// <summary>
        /// Vektor zur Linie (1/0/0) CX=1,CY=0,CZ=0
        /// </summary>
        public Vektor()
        {
            _cx = 1;
            _cy = 0;
            _cz = 0;
        }

        /// <summary>
        /// Konstruktion aus den Koordinaten. Ab hier muss man wissen wohin man will
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="z"></param>
        public Vektor(double x, double y, double z)
        {
            _cx = x;
            _cy = y;
            _cz = z;
        }

        /// <summary>
        /// Konstruktion zweiten Koordinaten
        /// </summary>
        public Vektor(double startX1, double startY1, double startZ1, double endX2, double endY2, double endZ2)
        {
            double xm = endX2 - startX1;
            double ym = endY2 - startY1;
            double zm = endZ2 - startZ1;

            _cx = xm;
            _cy = ym;
            _cz = zm;
        }

        /// <summary>
        /// Konstruktion
        /// </summary>
        public Vektor(Punkt3D startP1, Punkt3D endP2)
        {
            if (startP1 == null || endP2 == null)
            {
                _cx = 0;
                _cy = 0;
                _cz = 0;
            }
            else
            {
                _cx = endP2.X - startP1.X;
                _cy = endP2.Y - startP1.Y;
                _cz = endP2.Z - startP1.Z;
            }
        }

        public double Betrag
        {
            get
            {
                return Math.Sqrt(_cx * _cx + _cy * _cy + _cz * _cz);
            }
        }

        public double CX
        {
            get { return _cx; }
            set { _cx = value; }
        }

        public double CY
        {
            get { return _cy; }
            set { _cy = value; }
        }

        public double CZ
        {
            get { return _cz; }
            set { _cz = value; }
        }

        /// <summary>
        /// Der Einheitsvektor aus diesem Vektor
        /// </summary>
        /// <returns></returns>
        public Vektor getNormVector()
        {

            double new_cx = _cx / Betrag;
            double new_cy = _cy / Betrag;
            double new_cz = _cz / Betrag;
            Vektor ret = new Vektor(new_cx, new_cy, new_cz);
            return ret;
        }

        /// <summary>
        /// Kopiert diesen Vektor und kehrt ihn genau um
        /// </summary>
        /// <returns></returns>
        public Vektor getReverted()
        {
            return new Vektor(_cx * -1, _cy * -1, _cz * -1);
        }

        /// <summary>
        /// Das Kreuzprodukt zweier Vektoren ergibt den Normalenvektor
        /// </summary>
        /// <param name="v1"></param>
        /// <param name="v2"></param>
        /// <returns></returns>
        public static Vektor getKreuzprodukt(Vektor v1, Vektor v2)
        {
            if (v1 == null || v2 == null)
            {
                return null;
            }
            double _CX = v1.CY * v2.CZ - v1.CZ * v2.CY;
            double _CY = v1.CZ * v2.CX - v1.CX * v2.CZ;
            double _CZ = v1.CX * v2.CY - v1.CY * v2.CX;

            Vektor ret = new Vektor(_CX, _CY, _CZ);

            return ret;
        }

        /// <summary>
        /// berechnet den einfachen Winkel zweier Vektoren in grad und Modulo 180.
        /// Die Vorzeichen werden nicht mitgegeben. Siehe getWinkelVectVectMitvorzeichen();
        /// </summary>
        /// <param name="v1"></param>
        /// <param name="v2"></param>
        /// <returns></returns>
        public static double getWinkelVectVect(Vektor v1, Vektor v2)
        {
            double a = v1._cx * v2._cx + v1._cy * v2._cy + v1._cz * v2._cz;
            double b = v1.Betrag * v2.Betrag;

            double val = (a / b);
            if (val < -1) val = -1; if (val > 1) val = 1;

            double r = Math.Acos(val);
            r = r * 180 / Math.PI;
            return Math.Round(r, 10); //Genauigkeit, Stellen nach Komme, auf die in grad gerundet wird.
        }

        /// <summary>
        /// Berechnet den signfikaten Winkel zwischen zwei Vektoren auf der Basis der Vorgabe der damit zu verbindenden Achse
        /// </summary>
        /// <param name="v1"></param>
        /// <param name="v2"></param>
        /// <param name="ZAchse"></param>
        /// <returns></returns>
        public static double getWinkelVectVectMitvorzeichen(Vektor v1, Vektor v2, Vektor ZAchse)
        {
            double ret = getWinkelVectVect(v1, v2);
            try
            {
                Vektor kreuzProd = getKreuzprodukt(v1, v2);
                double winkelzwischenZAchseUndKreuzprodukt = Math.Round(getWinkelVectVect(kreuzProd, ZAchse), 2);
                int vorzeichenFuerWinkelZwischenV1UndV2 = 1;
                if (winkelzwischenZAchseUndKreuzprodukt == 0) vorzeichenFuerWinkelZwischenV1UndV2 = 1;
                else if (winkelzwischenZAchseUndKreuzprodukt == 180) vorzeichenFuerWinkelZwischenV1UndV2 = -1;
                else throw new ArgumentException("Die gegebene Z-Achse passt nicht zu sen zwei Vektoren");

                return ret * vorzeichenFuerWinkelZwischenV1UndV2;
            }
            catch (Exception)
            {
                return ret;
            }


        }


        /// <summary>
        /// Verschiebt einen Vektor 
        /// </summary>
        /// <param name="vect1"></param>
        /// <param name="vect2"></param>
        /// <returns></returns>
        public static Vektor operator +(Vektor vect1, Vektor vect2)
        {
            double newCX = vect2.CX + vect1.CX;
            double newCY = vect2.CY + vect1.CY;
            double newCZ = vect2.CZ + vect1.CZ;
            return new Vektor(newCX, newCY, newCZ);
        }

        /// <summary>
        /// Multipliziert skalar mit einem Vektor
        /// </summary>
        /// <param name="scalar"></param>
        /// <param name="vect"></param>
        /// <returns></returns>
        public static Vektor operator *(double scalar, Vektor vect)
        {
            double new_CX = vect.CX * scalar;
            double new_CY = vect.CY * scalar;
            double new_CZ = vect.CZ * scalar;
            return new Vektor(new_CX, new_CY, new_CZ);
        }

        /// <summary>
        /// Multipliziert skalar mit einem Vektor
        /// </summary>
        /// <param name="scalar"></param>
        /// <param name="vect"></param>
        /// <returns></returns>
        public static Vektor operator *(Vektor vect, double scalar)
        {
            return scalar * vect;
        }

        /// <summary>
        /// Stringausgabe
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            string ret = "";
            ret += this.CX.ToString("F4") + "x";
            ret += this.CY.ToString("F4") + "x";
            ret += this.CZ.ToString("F4");
            return ret;
        }
    }
}
