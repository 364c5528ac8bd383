/*
 * Plain data holders for a family of parameter sets: an abstract base with shared coordinates,
 * short fields, the F2 text and a list of measuring points, and one subclass per G-number that
 * adds its own fields. Base field initializers run before each derived constructor body, so the L2
 * and C1 values set in those constructors replace the base defaults. G628 and G629 also expose D1
 * and D2 as StartWinkel and WinkelSchritt. G628 stores AnzahlAntastungen as a plain value, while
 * G629 computes it from D2 and D3 and refuses to have it set.
 */
using System;
using System.Collections.Generic;

namespace LandeVan.DatenImpl
{
    internal abstract partial class DatenTchMillPlusAllg : IDatenTchProbe, IHaveSolids
    {


        internal double X ;
        internal double Y ;
        internal double Z ;

        /// <summary>
        /// Defaults to 10; only the G628 and G631 constructors raise it, to 20.
        /// </summary>
        internal double C1 = 10;
        /// <summary>
        /// Left at 10 by G623, G628 and G629; G620, G621, G622, G626, G627 and G631 set it to 0 in
        /// their constructors.
        /// </summary>
        internal double L2 = 10; //=G622 auf 0 setzen, =G627 auf 0 setzen

        internal double B3 = 10;

        internal short I1;
        internal short I3;
        protected short r ;
        /// <summary>
        /// Initialized with the same text as the F2_Standardwert constant, but as a separate
        /// literal, so editing one does not change the other.
        /// </summary>
        internal string F2 = "MC843" ; //standardwert ist "MC843"

        protected short s ;
        internal const string F2_Standardwert = "MC843";

        protected short t ;
        protected short u ;
        protected short v ;
        protected short w ;

        protected short y ;



        /// <summary>
        /// Passes the list reference through unchanged: the setter keeps the caller's own list, so
        /// later edits to that list show here, and null is stored as given.
        /// </summary>
        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get
            {
                return myMesspunkte;
            }

            set
            {
                myMesspunkte=value;
            }

        }

    }


    internal class DatenTchMillPlusG622 : DatenTchMillPlusAllg
    {
        internal short I5 ;
        internal double X1;
        internal double Y1;
        internal double Z1;
        internal short O1;
        internal short O2;
        /// <summary>
        /// Starts at 1, like I4 in G623, G626 and G627.
        /// </summary>
        internal short I4 = 1 ;


        public DatenTchMillPlusG622():base()
        {
            L2 = 0;
        }

    }


    internal class DatenTchMillPlusG623 : DatenTchMillPlusAllg
    {
        internal short I5 ;
        internal double X1;
        internal double Y1;
        internal double Z1;
        internal short O1;
        internal short O2;
        internal short I4 = 1 ;


        public DatenTchMillPlusG623() : base()
        {
            // Writes the 10 that L2 already has from the base initializer, so G623 keeps the base
            // default.
            L2 = 10;
        }
    }


    internal class DatenTchMillPlusG621 : DatenTchMillPlusAllg
    {
        internal short I5 ;
        internal double B1;
        internal short O1;

        public DatenTchMillPlusG621() : base()
        {
            L2 = 0;
        }
        
    }


    internal class DatenTchMillPlusG620 : DatenTchMillPlusAllg
    {
        internal double B1;
        internal double B2;
        internal short I5 ;
        internal double A1;
        internal short O3;

        public DatenTchMillPlusG620() : base()
        {
            L2 = 0;
        }
        
    }


    internal class DatenTchMillPlusG626 : DatenTchMillPlusAllg
    {
        internal double B1;
        internal double B2;
        internal short I5 ;
        internal double X1;
        internal double Y1;
        internal double Z1;
        internal short O1;
        internal short O2;
        internal short O4;
        internal short O5;
        internal short I4 = 1 ;


        public DatenTchMillPlusG626() : base()
        {
            L2 = 0;
        }
    }


    internal class DatenTchMillPlusG627 : DatenTchMillPlusAllg
    {
        internal double B1;
        internal double B2;
        internal short I5 ;
        internal double X1;
        internal double Y1;
        internal double Z1;
        internal short O1;
        internal short O2;
        internal short O4;
        internal short O5;
        internal short I4 = 1 ;

        public DatenTchMillPlusG627(): base()
        {
            L2 = 0;
        }
    }


    internal class DatenTchMillPlusG628 : DatenTchMillPlusAllg, IHaveZirkularDaten
    {
        internal double R;
        internal double D1;
        internal short I2;
        internal short I5 ;
        internal double X1;
        internal double Y1;
        internal double Z1;
        internal short O1;
        internal short O2;
        internal short O6;
        /// <summary>
        /// WinkelSchritt reads and writes this field; it starts at 90, while D1 (StartWinkel)
        /// starts at 0.
        /// </summary>
        internal double D2 = 90;


        public DatenTchMillPlusG628(): base()
        {
            L2 = 10;
            C1 = 20;
        }


        /// <summary>
        /// Stored freely with an initial value of 4 and independent of the angles, unlike the
        /// computed count in G629.
        /// </summary>
        public short AnzahlAntastungen
        {
            get;set;
        } = 4;


        public double StartWinkel
        {
            get
            {
                return D1;
            }

            set
            {
                D1 = value;
            }
        }

        public double WinkelSchritt
        {
            get
            {
                return D2;
            }

            set
            {
                D2 = value;
            }
        }
    }


    internal class DatenTchMillPlusG629 : DatenTchMillPlusAllg, IHaveZirkularDaten
    {
        internal double R;
        internal short I2;
        internal short I5 ;
        internal double X1;
        internal double Y1;
        internal double Z1;
        internal short O1;
        internal short O2;
        internal short O6;
        /// <summary>
        /// These defaults make D3 exactly twice D2 (180 = 2 × 90), the relation the WinkelSchritt
        /// setter keeps.
        /// </summary>
        internal double D1 = 90;
        internal double D2 = 90;
        internal double D3 = 180;

        public DatenTchMillPlusG629() : base()
        {
            L2 = 10;
        }

        /// <summary>
        /// Three when D3 is less than D2 + 5, otherwise four. With the defaults, 180 &lt; 95 is
        /// false, giving 4. Through WinkelSchritt D3 is always 2 × D2, so three only results for a
        /// step below 5, e.g. 3 → D3 6, 6 &lt; 8 → 3. Assigning D3 directly is not tied to that
        /// rule.
        /// </summary>
        public short AnzahlAntastungen
        {
            get
            {
                if (D3 < D2 + 5)
                {
                    return 3;
                }
                else
                {
                    return 4;
                }
            }

            set
            {
                // The count follows only from the angles, so any assignment throws
                // NotSupportedException.
                throw new NotSupportedException();
            }
        }
        public double StartWinkel
        {
            get
            {
                return D1;
            }

            set
            {
                D1 = value;
            }
        }
        public double WinkelSchritt
        {
            get
            {
                return D2;
            }

            set
            {
                D2 = value;
                // Keeps D3 at twice the step; for example WinkelSchritt 60 gives D2 60 and D3 120.
                D3 = value * 2;

            }
        }
    }

    internal class DatenTchMillPlusG631 : DatenTchMillPlusAllg
    {


        internal double X1;
        internal double Y1;
        internal double Z1;

        internal double X2;
        internal double Y2;
        internal double Z2;

        /// <summary>
        /// Unlike the O fields in the other classes, these start nonzero: 10, 11 and 12.
        /// </summary>
        internal short O1 = 10;
        internal short O2 = 11;
        internal short O3 = 12;


        public DatenTchMillPlusG631() : base()
        {
            // Raises C1 to 20 as G628 does, and sets L2 to 0.
            C1 = 20;
            L2 = 0;
        }
    }
}
