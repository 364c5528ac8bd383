using System;
using System.Linq;

namespace ZENLELIN.BaseGeo
{
    /// <summary>
    /// Eine einfache 4x4 Matrize.
    /// </summary>
    public class Matrix4
    {
        private double[,] values = new double[4, 4];

        /// <summary>
        /// Erstellt ein Matrix4 Objekt als Identitätsmatrix.
        /// </summary>
        public Matrix4()
        {
            AllesNullen();
            SetIdentity();
        }

        /// <summary>
        /// Erstellt einem Matrix4 Objekt, welches mit der Parametern von vorne nach hinten befüllt ist.
        /// </summary>
        public Matrix4(double d1, double d2, double d3, double d4, 
                       double d5, double d6, double d7, double d8, 
                       double d9, double d10, double d11, double d12,
                       double d13, double d14, double d15, double d16)
        {
            this.setValue(0, 0, d1);
            this.setValue(0, 1, d2);
            this.setValue(0, 2, d3);
            this.setValue(0, 3, d4);

            this.setValue(1, 0, d5);
            this.setValue(1, 1, d6);
            this.setValue(1, 2, d7);
            this.setValue(1, 3, d8);

            this.setValue(2, 0, d9);
            this.setValue(2, 1, d10);
            this.setValue(2, 2, d11);
            this.setValue(2, 3, d12);

            this.setValue(3, 0, d13);
            this.setValue(3, 1, d14);
            this.setValue(3, 2, d15);
            this.setValue(3, 3, d16);

        }


        /// <summary>
        /// Identitätsmatrix
        /// </summary>
        /// <returns></returns>
        public static Matrix4 Identity()
        {
            Matrix4 ret = new Matrix4();
            ret.SetIdentity();
            return ret;
        }

        /// <summary>
        /// Wandelt ein 4x4 doubleArray in eine Matrize
        /// </summary>
        /// <param name="mat"></param>
        /// <returns></returns>
        public static implicit operator Matrix4(double[,] mat)
        {
            if (mat == null) return null;
            Matrix4 ret = new Matrix4();
            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 4; j++)
                {
                    ret.setValue(i, j, mat[i, j]);
                }
            }
            return ret;
        }

        /// <summary>
        /// Wandelt die Matrize in ein 4x4 doubleArray
        /// </summary>
        /// <param name="mat"></param>
        /// <returns></returns>
        public static implicit operator double[,](Matrix4 mat)
        {
            double[,] ret = new double[4, 4];
            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 4; j++)
                {
                    ret[i, j] = mat.getValue(i, j);
                }
            }
            return ret;
        }

        /// <summary>
        /// Alles auf Null setzen
        /// </summary>
        private void AllesNullen()
        {
            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 4; j++)
                {
                    values[i, j] = 0;
                }
            }
        }

        /// <summary>
        /// Macht die Matrize zur Identitätsmatrix(1zeilen). Erst ALLES auf Nullen und dann Diagonale Eins
        /// </summary>
        public void SetIdentity()
        {
            AllesNullen();
            //Doppelzugriff auf Diagonale...
            values[0, 0] = 1;
            values[1, 1] = 1;
            values[2, 2] = 1;
            values[3, 3] = 1;
        }

        /// <summary>
        /// Macht eine Verschiebungsmatrize auf der Basis der Identitätsmatrix
        /// </summary>
        /// <param name="dx">Verschiebung in X</param>
        /// <param name="dy">Verschiebung in Y</param>
        /// <param name="dz">Verschiebung in Z</param>
        public void SetTranslation(double dx, double dy, double dz)
        {

            SetIdentity();
            values[0, 3] = dx;
            values[1, 3] = dy;
            values[2, 3] = dz;
        }
        /// <summary>
        /// //setzt die Rotationsmatrix um die X-Achse
        /// </summary>
        /// <param name="angleInDegree">Winkel in Grad</param>
        public void SetRotationAroundX(double angleInDegree)
        {
            SetIdentity();
            double angleR = angleInDegree * Math.PI / 180;
            double sinMx = Math.Sin(angleR);
            double cosMx = Math.Cos(angleR);
            values[0, 0] = 1;
            values[1, 1] = cosMx;
            values[1, 2] = sinMx * -1;
            values[2, 1] = sinMx;
            values[2, 2] = cosMx;
        }

        /// <summary>
        /// //setzt die Rotationsmatrix um die Y-Achse
        /// </summary>
        /// <param name="angleInDegree">Winkel in Grad</param>
        public void SetRotationAroundY(double angleInDegree)
        {
            SetIdentity();
            double angleR = angleInDegree * Math.PI / 180;
            double sinMx = Math.Sin(angleR);
            double cosMx = Math.Cos(angleR);
            values[0, 0] = cosMx;
            values[0, 2] = sinMx;
            values[1, 1] = 1;
            values[2, 0] = sinMx * -1;
            values[2, 2] = cosMx;
        }

        /// <summary>
        /// //setzt die Rotationsmatrix um die Z-Achse
        /// </summary>
        /// <param name="angleInDegree">Winkel in Grad</param>
        public void SetRotationAroundZ(double angleInDegree)
        {
            SetIdentity();
            double angleR = angleInDegree * Math.PI / 180;
            double sinMx = Math.Sin(angleR);
            double cosMx = Math.Cos(angleR);
            values[0, 0] = cosMx;
            values[0, 1] = sinMx * -1;
            values[1, 0] = sinMx;
            values[1, 1] = cosMx;
            values[2, 2] = 1;

        }

        /// <summary>
        /// //setzt die Rotationsmatrix um einen beliebigen Vektor
        /// 
        /// The cool rotation matix from Uni-Bonn:
        /// 
        /// 
        /// |X.X*(1-cosw)+cosw     X.Y*(1-cosw)-Z*sinw    X.Z*(1-cosw)+Y*sinw|
        /// R       =   |Y.X*(1-cosw)+Z*sinw    Y.Y*(1-cosw)+cosw     Y.Z*(1-cosw)-X*sinw|
        /// |Z.X*(1-cosw)-Y*sinw    Z.Y*(1-cosw)+X*sinw   Z.Z*(1-cosw)+cosw  |
        /// 
        /// 
        /// </summary>
        /// <param name="angleInDegree">Winkel in Grad</param>
        public void SetRotationAroundVektor(double angleInDegree, Vektor v)
        {
            SetIdentity();
            double angleR = angleInDegree * Math.PI / 180;
            double sinMx = Math.Sin(angleR);
            double cosMx = Math.Cos(angleR);
            values[0, 0] = v.CX * v.CX * (1 - cosMx) + cosMx;
            values[0, 1] = v.CX * v.CY * (1 - cosMx) - v.CZ * sinMx;
            values[0, 2] = v.CX * v.CZ * (1 - cosMx) + v.CY * sinMx;
            values[1, 0] = v.CY * v.CX * (1 - cosMx) + v.CZ * sinMx;
            values[1, 1] = v.CY * v.CY * (1 - cosMx) + cosMx;
            values[1, 2] = v.CY * v.CZ * (1 - cosMx) - v.CX * sinMx;
            values[2, 0] = v.CZ * v.CX * (1 - cosMx) - v.CY * sinMx;
            values[2, 1] = v.CZ * v.CY * (1 - cosMx) + v.CX * sinMx;
            values[2, 2] = v.CZ * v.CZ * (1 - cosMx) + cosMx;
        }

        /// <summary>
        /// Setzt einen Wert in der Matrize.
        /// </summary>
        /// <param name="Zeile">Zeile innerhalb der Matrize. 0 ist die erste Zeile von oben.</param>
        /// <param name="Reihe">Reihe innerhalb der Matrize. Also die senkrechte. 0 ist die Linke.</param>
        /// <param name="Value">Einzutragender Wert</param>
        public void setValue(int Zeile, int Reihe, double Value)
        {
            values[Zeile, Reihe] = Value;
        }


        /// <summary>
        /// Holt einen Wert aus der Matrize.
        /// </summary>
        /// <param name="Zeile">Zeile innerhalb der Matrize. 0 ist die erste Zeile von oben.</param>
        /// <param name="Reihe">Reihe innerhalb der Matrize. Also die senkrechte. 0 ist die Linke.</param>
        /// <returns></returns>
        public double getValue(int Zeile, int Reihe)
        {
            return values[Zeile, Reihe];
        }

        /// <summary>
        /// Berechnet die inverse Matrize
        ///</summary>
        public Matrix4 InverseMatrix
        {
            get
            {
                Matrix4 ret = (Matrix4)InvertMatrix(this);
                if (ret == null) throw new Exception("Eine inverse Matrize konnte nicht gefunden werden");
                return ret;
            }
        }

        /// <summary>
        /// Invertiert ein doubeArray
        /// </summary>
        /// <param name="matrix">das Array zum Invertieren </param>
        /// <returns>invertiertes Array</returns>
        private double[,] InvertMatrix(double[,] matrix)
        {

            int n = matrix.GetUpperBound(0) + 1;
            double[,] ident = new double[n, 2 * n], invers;
            int m;
            for (int i = 0; i < n; i++)
            {
                for (int j = 0; j < n; j++)
                    ident[i, j] = matrix[i, j];
                // Einheitsmatrix anhängen
                ident[i, i + n] = 1;
            }
            // Spaltenzahl der erweiterten Matrix
            m = 2 * n;
            for (int i = 0; i < n; i++)
            {
                // Falls Pivotelement 0, Suche Zeile mit einem Wert ungleich Null
                if (Math.Abs(ident[i, i]) < 0.00001)
                {
                    for (int k = i + 1; k < n; k++)
                    {
                        if (Math.Abs(ident[k, i]) > 0.00001)
                        {
                            for (int s = 0; s < m; s++)
                            {
                                double tmp = ident[i, s];
                                ident[i, s] = ident[k, s];
                                ident[k, s] = tmp;
                            }
                            break;
                        }
                    }
                }
                // Zeile durch Pivotelement teilen
                if (Math.Abs(ident[i, i]) > 0.00001)
                {
                    for (int s = 0; s < m; s++)
                        if (s != i)
                            ident[i, s] /= ident[i, i];
                    ident[i, i] = 1;
                    // Von allen Zeilen x-fache der aktuellen Zeile abziehen.
                    for (int s = 0; s < n; s++)
                    {
                        if (s != i)
                        {
                            double mult = ident[s, i] / ident[i, i];
                            for (int k = 0; k < m; k++)
                                ident[s, k] -= mult * ident[i, k];
                        }
                    }
                }
                // keine Zeile mit einem Wert ungleich Null: die Matrize ist nicht invertierbar
                else return null;
            }
            // die rechte Hälfte der Matrix holen
            if (ident[n - 1, n - 1] == 0) return null;
            else
            {
                invers = new double[n, n];
                for (int i = 0; i < n; i++)
                    for (int j = 0; j < n; j++)
                        invers[i, j] = ident[i, j + n];
                return invers;
            }
        }

        /// <summary>
        /// Gibt eine Matrize mit reinen Drehanteilen ohne Verschiebung. Für Normalen Vektoren z.B.
        /// </summary>
        public Matrix4 DrehMatize
        {
            get
            {
                Matrix4 ret = this.Clone();
                ret.setValue(0, 3, 0);
                ret.setValue(1, 3, 0);
                ret.setValue(2, 3, 0);

                ret.setValue(3, 3, 1);
                return ret;
            }
        }

        /// <summary>
        /// Multipliziert die Matrize mit einem Punkt
        /// 
        /// MAT * Vektor
        /// </summary>
        /// <param name="mat"></param>
        /// <param name="point"></param>
        /// <returns></returns>
        public static Punkt3D operator *(Matrix4 mat, Punkt3D point)
        {
            Punkt3D res = new Punkt3D();
            res.X = point.X * mat.getValue(0, 0) +
                point.Y * mat.getValue(0, 1) +
                point.Z * mat.getValue(0, 2) +
                1.0 * mat.getValue(0, 3);

            res.Y = point.X * mat.getValue(1, 0) +
                point.Y * mat.getValue(1, 1) +
                point.Z * mat.getValue(1, 2) +
                1.0 * mat.getValue(1, 3);

            res.Z = point.X * mat.getValue(2, 0) +
                point.Y * mat.getValue(2, 1) +
                point.Z * mat.getValue(2, 2) +
                1.0 * mat.getValue(2, 3);
            return res;
        }

        /// <summary>
        /// Multipliziert die Matrize mit einem Vektor
        /// 
        /// MAT * Vektor
        /// </summary>
        /// <param name="mat"></param>
        /// <param name="vektor"></param>
        /// <returns></returns>
        public static Vektor operator *(Matrix4 mat, Vektor vektor)
        {
            double cx = vektor.CX * mat.getValue(0, 0)
                        + vektor.CY * mat.getValue(0, 1)
                        + vektor.CZ * mat.getValue(0, 2);

            double cy = vektor.CX * mat.getValue(1, 0)
                        + vektor.CY * mat.getValue(1, 1)
                        + vektor.CZ * mat.getValue(1, 2);

            double cz = vektor.CX * mat.getValue(2, 0)
                        + vektor.CY * mat.getValue(2, 1)
                        + vektor.CZ * mat.getValue(2, 2);


            Vektor ret = new Vektor(cx, cy, cz);
            return ret;
        }

        /// <summary>
        /// *-Operator zum Überladen
        /// </summary>
        /// <param name="mat"></param>
        /// <param name="mat2"></param>
        /// <returns></returns>
        public static Matrix4 operator *(Matrix4 mat, Matrix4 mat2)
        {
            Matrix4 ret = new Matrix4();
            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 4; j++)
                {
                    double wertInZeilenUndSpaltenmultiplikation = 0;
                    for (int k = 0; k < 4; k++)
                    {
                        double a = mat.getValue(i, k);
                        double b = mat2.getValue(k, j);

                        double pro = a * b;

                        wertInZeilenUndSpaltenmultiplikation += pro;
                    }
                    ret.setValue(i, j, wertInZeilenUndSpaltenmultiplikation);
                }
            }
            return ret;
        }


        /// <summary>
        /// Kopiert die Matrix-Instanz
        /// </summary>
        /// <returns></returns>
        public Matrix4 Clone()
        {
            Matrix4 ret = new Matrix4();

            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 4; j++)
                {
                    ret.setValue(i, j, this.values[i, j]);
                }
            }


            return ret;
        }

        /// <summary>
        /// Instanz-Gleichheit ist ihre Elementgleichheit
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            Matrix4 mat2;
            if (obj is Matrix4)
            {
                mat2 = obj as Matrix4;
            }
            else return false;

            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 4; j++)
                {
                    if (mat2.getValue(i, j) != this.getValue(i, j)) return false;
                }
            }

            return true;

        }

        /// <summary>
        /// Gibt die Werte als String aus
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            string ret = "";
            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 4; j++)
                {
                    ret += this.values[i, j].ToString("F3") + " ";
                }
            }
            ret = ret.Trim();
            return ret;
        }
    }

}
