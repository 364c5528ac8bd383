using System.Runtime.Serialization;

namespace ZENLELIN.BaseGeo
{
    /// <summary>
    /// Ein 3D-Punkt.
    /// </summary>
        [DataContract]
    public class Punkt3D
    {
        [DataMember]
        private double x = 0.0;
        [DataMember]
        private double y = 0.0;
        [DataMember]
        private double z = 0.0;

        /// <summary>
        /// Erstellt einen Punkt im Raum.
        /// </summary>
        public Punkt3D()
        {
        }

        /// <summary>
        /// Erstellt einen Punkt mit gegebenen Koordinaten im Raum.
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="z"></param>
        public Punkt3D(double x, double y, double z)
        {
            this.x = x;
            this.y = y;
            this.z = z;
        }


        /// <summary>
        /// Überladung für eine srkalare Operation "*". Ein Punkt wird in der Länge relativ zum Koordinatenursprung ausgedehnt.
        /// </summary>
        /// <param name="p"></param>
        /// <param name="skalar"></param>
        /// <returns></returns>
        public static Punkt3D operator *(Punkt3D p, double skalar)
        {
            return new Punkt3D(p.x * skalar, p.y * skalar, p.z * skalar);
        }

        /// <summary>
        /// X-Koordinate
        /// </summary>
        public double X
        {
            get
            {
                return x;
            }

            set
            {
                x = value;
            }
        }

        /// <summary>
        /// Y-Koordinate
        /// </summary>
        public double Y
        {
            get
            {
                return y;
            }

            set
            {
                y = value;
            }
        }

        /// <summary>
        /// Z-Koordinate
        /// </summary>
        public double Z
        {
            get
            {
                return z;
            }

            set
            {
                z = value;
            }
        }


        /// <summary>
        /// Ein Punkt, der im absoluten Koordinatenzentrum steht
        /// </summary>
        public static Punkt3D Origin
        {
            get
            {
                return new ZENLELIN.BaseGeo.Punkt3D(0, 0, 0);
            }
        }

        /// <summary>
        /// Erstellt einen Klon von diesem Punkt.
        /// </summary>
        /// <returns></returns>
        public Punkt3D Clone()
        {
            return new Punkt3D(this.x, this.y, this.z);
        }
    }
}
