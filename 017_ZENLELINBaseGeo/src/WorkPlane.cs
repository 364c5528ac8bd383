using ZENLELIN.Utility;

namespace ZENLELIN.BaseGeo
{
    /// <summary>
    /// Eine Arbeitsebene / ein Koordinatensystem. Jedes Koordinatensystem hat
    /// einen Ursprung (0,0,0 im Arbeitsgebiet) und eine Aufteilung in drei
    /// Richtungen. Ich nehme normalerweise dazu die klassischen X-, Y- und Z-Achsen.
    /// 
    /// Zumeist sind derartige Koordinatensysteme einfach zueinander gekippt,sodass
    /// nur zwei Vektoren frei gesetzt werden können. Der dritte ergibt sich dann rein
    /// rechnerisch.
    /// 
    /// Da die Informationen aus dem Koordinatensystem kommt, habe ich keine
    /// öffentlichen Setter vorgehalten.
    /// 
    /// </summary>
    public class WorkPlane
    {
        protected Punkt3D Ursprungspunkt;
        public Vektor XAchse { get; protected set; }
        public Vektor YAchse { get; protected set; }
        public Vektor ZAchse { get; protected set; }
        public string workPlaneName;
        protected System.Globalization.NumberFormatInfo nbfi = new System.Globalization.NumberFormatInfo();

        /// <summary>
        /// Erstellt ein Koordinatensystem, welches gleich dem absoluten Raum ist
        /// </summary>
        public WorkPlane()
        {
            nbfi.NumberDecimalSeparator = ".";
            Ursprungspunkt = new Punkt3D();
            XAchse = new Vektor(1, 0, 0);
            YAchse = new Vektor(0, 1, 0);
            ZAchse = new Vektor(0, 0, 1);
            this.workPlaneName = "Absolut";
        }

        /// <summary>
        /// Erstellt ein Koordinatensystem aus allen notwenigen Informationen.
        /// </summary>
        /// <param name="origin"></param>
        /// <param name="xAchse"></param>
        /// <param name="yAchse"></param>
        /// <param name="zAchse"></param>
        public WorkPlane(Punkt3D origin, Vektor xAchse, Vektor yAchse, Vektor zAchse, string Name)
        {
            Ursprungspunkt = origin;
            XAchse = xAchse;
            YAchse = yAchse;
            ZAchse = zAchse;
            workPlaneName = Name;
        }


        /// <summary>
        /// Ursprungs-X
        /// </summary>
        public double xor
        {
            get
            {
                return Ursprungspunkt.X;
            }

        }

        /// <summary>
        /// Ursprungs-Y
        /// </summary>
        public double yor
        {
            get
            {
                return Ursprungspunkt.Y;
            }

        }

        /// <summary>
        /// Ursprungs-Z
        /// </summary>
        public double zor
        {
            get
            {
                return Ursprungspunkt.Z;
            }
        }

        /// <summary>
        /// X-Achse = X-CX Wert des X-Achsvektors
        /// </summary>
        public double xcx
        {
            get
            {
                return XAchse.CX;
            }

        }

        /// <summary>
        /// X-Achse = X-CY Wert des X-Achsvektors
        /// </summary>
        public double xcy
        {
            get
            {
                return XAchse.CY;
            }

        }

        /// <summary>
        /// X-Achse = X-CZ Wert des X-Achsvektors
        /// </summary>
        public double xcz
        {
            get
            {
                return XAchse.CZ;
            }

        }

        /// <summary>
        /// Y-Achse = X-CX Wert des Y-Achsvektors
        /// </summary>
        public double ycx
        {
            get
            {
                return YAchse.CX;
            }

        }

        /// <summary>
        /// Y-Achse = X-CY Wert des Y-Achsvektors
        /// </summary>
        public double ycy
        {
            get
            {
                return YAchse.CY;
            }

        }

        /// <summary>
        /// Y-Achse = X-CZ Wert des Y-Achsvektors
        /// </summary>
        public double ycz
        {
            get
            {
                return YAchse.CZ;
            }

        }

        /// <summary>
        /// Z-Achse = X-CX Wert des Z-Achsvektors
        /// </summary>
        public double zcx
        {
            get
            {
                return ZAchse.CX;
            }

        }

        /// <summary>
        /// Z-Achse = X-CY Wert des Z-Achsvektors
        /// </summary>
        public double zcy
        {
            get
            {
                return ZAchse.CY;
            }

        }

        /// <summary>
        /// Z-Achse = X-CZ Wert des Z-Achsvektors
        /// </summary>
        public double zcz
        {
            get
            {
                return ZAchse.CZ;
            }

        }

        /// <summary>
        /// Holt die Matrize, um meine Koordinaten in ein absolutes System
        /// zu transformieren.
        /// 
        /// 	Dazu wird eine Rotations- und eine Verschiebungsmatrize verwendet.
        /// </summary>
        public Matrix4 MatrixAbfrageAbsoluteKoordinatenInMeinemSystem
        {
            get
            {
                //3x3er Rotationsmatrix
                Matrix4 ret = new Matrix4();

                ret.setValue(0, 0, XAchse.CX);
                ret.setValue(0, 1, XAchse.CY);
                ret.setValue(0, 2, XAchse.CZ);

                ret.setValue(1, 0, YAchse.CX);
                ret.setValue(1, 1, YAchse.CY);
                ret.setValue(1, 2, YAchse.CZ);

                ret.setValue(2, 0, ZAchse.CX);
                ret.setValue(2, 1, ZAchse.CY);
                ret.setValue(2, 2, ZAchse.CZ);

                Punkt3D toPunkt = ret.DrehMatize * Ursprungspunkt;
                toPunkt *= -1;

                //Verschiebung, die Achsen drehen sich natürlich auch rund um meine Verschiebung
                ret.setValue(0, 3, toPunkt.X);
                ret.setValue(1, 3, toPunkt.Y);
                ret.setValue(2, 3, toPunkt.Z);
                return ret;
            }
        }

        /// <summary>
        /// Holt die Matrize, um einen absoluten Vektor und Punkt in mein System zu bekommen.
        /// Die Achsen stehen als Spalten, der Ursprung als Verschiebung.
        /// </summary>
        public Matrix4 MatrixAbfrageMeineKoordinatenInAbsolut
        {
            get
            {
                //3x3er Rotationsmatrix
                Matrix4 ret = new Matrix4();

                ret.setValue(0, 0, XAchse.CX);
                ret.setValue(1, 0, XAchse.CY);
                ret.setValue(2, 0, XAchse.CZ);

                ret.setValue(0, 1, YAchse.CX);
                ret.setValue(1, 1, YAchse.CY);
                ret.setValue(2, 1, YAchse.CZ);

                ret.setValue(0, 2, ZAchse.CX);
                ret.setValue(1, 2, ZAchse.CY);
                ret.setValue(2, 2, ZAchse.CZ);

                //Verschiebung, die Ursprünge müssen ja zu einander stehen
                ret.setValue(0, 3, Ursprungspunkt.X);
                ret.setValue(1, 3, Ursprungspunkt.Y);
                ret.setValue(2, 3, Ursprungspunkt.Z);

                return ret;
            }
        }

        /// <summary>
        /// Verschiebt My Koordinaten zu Absoluten KOordinaten
        /// </summary>
        public Matrix4 MatrixVerschiebeMeineKoordinatenZuAbsolut
        {
            get
            {
                return this.MatrixAbfrageAbsoluteKoordinatenInMeinemSystem;
            }
        }
        /// <summary>
        /// Verschiebt Absolute Koordinaten zu MY Koordinaten
        /// </summary>
        public Matrix4 MatrixVerschiebeAbsoluteKoordinatenZuMir
        {
            get { return MatrixAbfrageMeineKoordinatenInAbsolut; }
        }

        /// <summary>
        /// Klont den WorkPlane, aber transformiert dann mit der gegebenen Matrize
        /// </summary>
        /// <param name="mat"></param>
        /// <returns></returns>
        public WorkPlane CloneAndTransform(Matrix4 mat)
        {

            Punkt3D newOurs = mat * Ursprungspunkt;
            Vektor newX = mat * XAchse;
            Vektor newY = mat * YAchse;
            Vektor newZ = mat * ZAchse;
            WorkPlane ret = new WorkPlane(newOurs, newX, newY, newZ, this.workPlaneName);
            return ret;
        }



        /// <summary>
        /// gibt Namen und Werte aus
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {

            return this.workPlaneName + " XCX:" + this.xcx.ToString("f2", nbfi) + " XCY:" + this.xcy.ToString("f2", nbfi) + " XCZ:" + this.xcz.ToString("f2", nbfi) +
                                        " ZCX:" + this.zcx.ToString("f2", nbfi) + " ZCY:" + this.zcy.ToString("f2", nbfi) + " ZCZ:" + this.zcz.ToString("f2", nbfi);
        }

        /// <summary>
        /// Instanz-Gleichheit ist ihre Elementgleichheit
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            int toleranz = 3; //3stellen gerundet

            if (obj is WorkPlane)
            {
                WorkPlane WP = obj as WorkPlane;
                if (!WP.xcx.sindDoubleGleichMitToleranz(this.xcx, toleranz)) return false;
                if (!WP.xcy.sindDoubleGleichMitToleranz(this.xcy, toleranz)) return false;
                if (!WP.xcz.sindDoubleGleichMitToleranz(this.xcz, toleranz)) return false;
                if (!WP.zcx.sindDoubleGleichMitToleranz(this.zcx, toleranz)) return false;
                if (!WP.zcy.sindDoubleGleichMitToleranz(this.zcy, toleranz)) return false;
                if (!WP.zcz.sindDoubleGleichMitToleranz(this.zcz, toleranz)) return false;

                if (!WP.xor.sindDoubleGleichMitToleranz(this.xor, toleranz)) return false;
                if (!WP.yor.sindDoubleGleichMitToleranz(this.yor, toleranz)) return false;
                if (!WP.zor.sindDoubleGleichMitToleranz(this.zor, toleranz)) return false;

                return true;
            }
            else return false;





        }

    }
}
