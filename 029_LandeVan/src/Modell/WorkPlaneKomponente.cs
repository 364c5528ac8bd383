/*
 * Turns a workplane, meaning an origin plus x, y and z axes, into NC program lines, and shows a
 * project's operations as a WPF tree grouped by workplane. WorkPlaneKomponente keeps its lines in
 * ncCode. aktualisiereDich reloads a 3- or 5-axis template for the chosen PPS, fills its
 * #-placeholders with the origin, axis components and the A/B/C angles from
 * SinumericPlaneCalculator, and puts a FACE_BEGIN tag line in front. WorkplaneAusTabelle gets
 * fixed TABLECALL lines at construction, and its own aktualisiereDich does nothing.
 * ProjektNullPunkt only relabels itself, and WorkplaneDummy's own AddZeile and AlleZeilen drop and
 * hide lines. Projekt2Nodes walks the operations in order and opens a new workplane node whenever
 * the tolerant Equals sees a different workplane.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using VISICAD;

using ZENLELIN.BaseGeo;

using System.Globalization;

using LandeVan.SinumerikSchnittstelle;

using DatenModell;

using LandeVan.VorlagenTexte;

using ZENLELIN.Utility.Datenmodell_VISI;


namespace LandeVan.Modell
{
    /// <summary>
    /// NC-Workplane
    /// </summary>
    public class WorkPlaneKomponente : WorkPlane, INCKomponent
    {

        /// <summary>
        /// Output lines of this workplane. headerMitDatenBefuellen clears and rebuilds the list
        /// from the template, so lines added earlier through AddZeile or WorkplanedatenAustauschen
        /// are lost on the next update.
        /// </summary>
        private List<String> ncCode;


        /// <summary>
        /// Written only in the MillPlus branch of headerMitDatenBefuellen when a template line
        /// holds #_B4. Other PPS values, and templates without that key, leave the previous value
        /// in place; a new object starts with false.
        /// </summary>
        public bool rotationB4_isUsed
        {
            get;
            private set;
        }



        /// <summary>
        /// A freshly constructed NumberFormatInfo is culture-independent and already uses '.' as
        /// its decimal separator, so ToString(nbfi) writes 12.5 even where the current culture uses
        /// a comma. Only the parameterless constructor also sets the separator explicitly.
        /// </summary>
        private NumberFormatInfo nbfi = new NumberFormatInfo();

        protected VorlagenListe myVorlagen = VorlagenListe.Liste;

        /// <summary>
        /// Transform between absolute space and this workplane. The parameterless constructor sets
        /// it to identity, the VISI constructor fills it from VISIWorkPlane.WorkPlaneWorld, and the
        /// Punkt3D constructor leaves it unset.
        /// </summary>
        private VISIMatrix matVonAbsolutZuProjektNullpunkt ;

        private VISIMatrix matVonProjektNullpunktZuAbsolut ;

        /// <summary>
        /// True only for objects made by the parameterless or the VISI constructor. While it is
        /// false, both matrix properties return null; that includes every result of either
        /// CloneAndTransform, since both use the Punkt3D constructor.
        /// </summary>
        private bool binAusVisi = false;


        /// <summary>
        /// Sets the decimal dot and starts with no lines and identity matrices; origin and axes
        /// stay as the base WorkPlane constructor leaves them.
        /// </summary>
        public WorkPlaneKomponente()
        {
            nbfi.NumberDecimalSeparator = ".";
            ncCode = new List<string>();

            matVonProjektNullpunktZuAbsolut = new VISIMatrix() as VISIMatrix;
            matVonProjektNullpunktZuAbsolut.SetIdentity();

            matVonAbsolutZuProjektNullpunkt = new VISIMatrix() as VISIMatrix;
            matVonAbsolutZuProjektNullpunkt.SetIdentity();

            binAusVisi = true;
        }

        /// <summary>
        /// Leaves both matrices unset and binAusVisi false, so the matrix properties of workplanes
        /// made here return null.
        /// </summary>
        public WorkPlaneKomponente(Punkt3D origin, Vektor xAchse, Vektor yAchse, Vektor zAchse, String Name) : base(origin, xAchse, yAchse, zAchse, Name)
        {
            ncCode = new List<string>();
            binAusVisi = false;
        }

        public WorkPlaneKomponente(VISIWorkPlane FromVisi)
        {
            ncCode = new List<string>();
            this.workPlaneName = FromVisi.Name;
            // The VISI origin is multiplied by 1000, while the axis components are copied
            // unscaled. WorkplaneAusTabelle.CloneAndTransform reverses the factor with 0.001
            // before handing points back to VISI. Example: a VISI origin X of 0.25 becomes 250.
            this.Ursprungspunkt = new Punkt3D()
            {
                X = FromVisi.Origin.X * 1000,
                Y = FromVisi.Origin.Y * 1000,
                Z = FromVisi.Origin.Z * 1000 
            };

            this.XAchse = new Vektor(FromVisi.XAxis.CX, FromVisi.XAxis.CY, FromVisi.XAxis.CZ);
            this.YAchse = new Vektor(FromVisi.YAxis.CX, FromVisi.YAxis.CY, FromVisi.YAxis.CZ);
            this.ZAchse = new Vektor(FromVisi.ZAxis.CX, FromVisi.ZAxis.CY, FromVisi.ZAxis.CZ);


            matVonProjektNullpunktZuAbsolut = new VISIMatrix() as VISIMatrix;

            matVonAbsolutZuProjektNullpunkt = new VISIMatrix() as VISIMatrix;


            // Fills both matrices from the VISI workplane through out parameters, so the
            // properties below return them.
            FromVisi.WorkPlaneWorld(out matVonProjektNullpunktZuAbsolut, out matVonAbsolutZuProjektNullpunkt);

            binAusVisi = true;
        }


        /// <summary>
        /// Returns null instead of a matrix for workplanes built from points and vectors, including
        /// clones.
        /// </summary>
        public VISIMatrix MatVonAbsolutZuProjektNullpunkt
        {
            get
            {
                if (binAusVisi)
                {
                    return matVonAbsolutZuProjektNullpunkt;
                }
                else
                {
                    return null;
                }  
            }

        }

        /// <summary>
        /// Same null rule as MatVonAbsolutZuProjektNullpunkt.
        /// </summary>
        public VISIMatrix MatVonProjektNullpunktZuAbsolut
        {
            get
            {
                if (binAusVisi)
                {
                    return matVonProjektNullpunktZuAbsolut;
                }
                else
                {
                    return null;
                }  
            }

        }

        /// <summary>
        /// neuer Workplane aufgrund der übergebenen Matrix
        /// </summary>
        /// <param name="mat">4x4 matrix vom Typ <see cref="Matrix4"/></param>
        /// <returns></returns>
        public WorkPlaneKomponente CloneAndTransform(Matrix4 mat)
        {
            // Applies mat to the origin as a point and to each axis as a vector through the
            // Matrix4 operators. The clone keeps the name but starts with no lines and null
            // matrices, so it has output only after aktualisiereDich or AddZeile.
            Punkt3D neuerOrigin = mat * Ursprungspunkt;
            Vektor neueXAchse = mat * XAchse;
            Vektor neueYAchse = mat * YAchse;
            Vektor neueZAchse = mat * ZAchse;
            return new WorkPlaneKomponente(neuerOrigin, neueXAchse, neueYAchse, neueZAchse, workPlaneName);
        }


        /// <summary>
        /// Builds the tag line from the name, nine axis components and three origin values. Each
        /// value is rounded to globalConfigSystem.AnzahlKommastellenBeiMilimeter digits and turned
        /// to text by string concatenation rather than through nbfi. WorkplaneAusTabelle reuses
        /// this line with a different keyword.
        /// </summary>
        protected String FaceBeginnZeile()
        {
            String res = " ;FACE_BEGIN" + " #" + workPlaneName +
                             " #XCX:" + Math.Round(xcx, globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #XCY:" + Math.Round(xcy, globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #XCZ:" + Math.Round(xcz, globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #YCX:" + Math.Round(ycx, globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #YCY:" + Math.Round(ycy, globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #YCZ:" + Math.Round(ycz, globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #ZCX:" + Math.Round(zcx, globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #ZCY:" + Math.Round(zcy, globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #ZCZ:" + Math.Round(zcz, globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #XOR:" + Math.Round(xor,  globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #YOR:" + Math.Round(yor, globalConfigSystem.AnzahlKommastellenBeiMilimeter) + 
                             " #ZOR:" + Math.Round(zor, globalConfigSystem.AnzahlKommastellenBeiMilimeter);

            return res;
        }

        /// <summary>
        /// Rebuilds ncCode for one PPS. It loads the template, computes and rounds A/B/C,
        /// substitutes placeholders line by line into fertigList, swaps fertigList in, and then
        /// puts the tag line first. For a PPS other than Alle, Sinumerik and MillPlus, the template
        /// lines stay unsubstituted but still get the tag line.
        /// </summary>
        private void headerMitDatenBefuellen(PPS currentPPS, bool multiAxis)
        {
            ncCode.Clear();

            // multiAxis picks the 5-axis template. For MillPlus it also decides whether a nonzero
            // A or B draws a warning and how a #_B4 line is treated.
            if (multiAxis)
            {
                ncCode.AddRange(myVorlagen.getText(currentPPS, VorlagenArt.Plane5Achs));

            }
            else
            {
                ncCode.AddRange(myVorlagen.getText(currentPPS, VorlagenArt.Plane3Achs));
            }

            List<String> fertigList = new List<string>();


            // CalculateZYX derives the A, B and C angles from this workplane. They are rounded
            // with the same digit count as lengths and formatted with nbfi, so the code below
            // compares them as strings such as "0". Example with 3 digits: 29.99999 rounds to 30
            // and becomes "30".
            Tuple<double, double, double> ABC = SinumericPlaneCalculator.CalculateZYX(this);


            double aNachRundung = Math.Round(ABC.Item1, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            double bNachRundung = Math.Round(ABC.Item2, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            double cNachRundung = Math.Round(ABC.Item3, globalConfigSystem.AnzahlKommastellenBeiMilimeter);

            String A = aNachRundung.ToString(nbfi);
            String B = bNachRundung.ToString(nbfi);
            String C = cNachRundung.ToString(nbfi);


            // Alle branch: replaces the origin keys, the x-axis components (#BX/#BY/#BZ), the
            // z-axis components (#NX/#NY/#NZ), #F with fixed text, and finally the angles.
            if(currentPPS == PPS.Alle)
            {


                foreach (var item in ncCode)
                {
                    String itemOBjekt = item;

                    if (itemOBjekt.Contains("#XOR"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#XOR", Math.Round(xor, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }
                    if (itemOBjekt.Contains("#YOR"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#YOR", Math.Round(yor, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }
                    if (itemOBjekt.Contains("#ZOR"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#ZOR", Math.Round(zor, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }

                    // #BX, #BY and #BZ are replaced before #B further down; otherwise Replace
                    // would turn "#BX" into the B angle followed by a literal X.
                    if (itemOBjekt.Contains("#BX"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#BX", Math.Round(xcx, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }
                    if (itemOBjekt.Contains("#BY"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#BY", Math.Round(xcy, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }
                    if (itemOBjekt.Contains("#BZ"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#BZ", Math.Round(xcz, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }

                    if (itemOBjekt.Contains("#NX"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#NX", Math.Round(zcx, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }
                    if (itemOBjekt.Contains("#NY"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#NY", Math.Round(zcy, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }
                    if (itemOBjekt.Contains("#NZ"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#NZ", Math.Round(zcz, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }

                    // #F always becomes the literal 5000; no field of this class supplies it.
                    if (itemOBjekt.Contains("#F"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#F", "5000");
                    }



                    // Angles come last in each branch, so the longer keys that start with #B are
                    // already gone by then.
                    if (itemOBjekt.Contains("#A"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#A", A);
                    }
                    if (itemOBjekt.Contains("#B"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#B", B);
                    }
                    if (itemOBjekt.Contains("#C"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#C", C);
                    }
                    fertigList.Add(itemOBjekt);
                }

                ncCode = fertigList;
            }
            ////Sinumerik////////////////////////////////////
            else if (currentPPS == PPS.Sinumerik)
            {
                // Sinumerik branch: substitutes only the origin and the three angles; any axis or
                // feed keys in the template stay as text.
                foreach (var item in ncCode)
                {
                    String itemOBjekt = item;

                    if (itemOBjekt.Contains("#XOR"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#XOR", Math.Round(xor, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }
                    if (itemOBjekt.Contains("#YOR"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#YOR", Math.Round(yor, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }
                    if (itemOBjekt.Contains("#ZOR"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#ZOR", Math.Round(zor, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }

                    if (itemOBjekt.Contains("#A"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#A", A);
                    }
                    if (itemOBjekt.Contains("#B"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#B", B);
                    }
                    if (itemOBjekt.Contains("#C"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#C", C);
                    }
                    fertigList.Add(itemOBjekt);
                }

                ncCode = fertigList;

            }

            else if (currentPPS == PPS.MillPlus)
            {
                // C alone supplies the value for #_B4 further down.
                String eineZeilef = C;

                // In 3-axis mode, a nonzero A or B puts a warning comment ahead of all template
                // lines. The test is on the formatted strings, so an angle that rounds to 0 counts
                // as zero; with 3 digits, A = 0.0004 becomes "0" and draws no warning.
                if(!multiAxis)
                {
                    if (A != 0.0.ToString(nbfi) || B != 0.0.ToString(nbfi))
                    {
                        fertigList.Add("; Arbeitsebene in 3-Achs ungültig, nur Drehung um Z verwendet!");
                    }
                }






                foreach (var item in ncCode)
                {
                    String itemOBjekt = item;

                    if (itemOBjekt.Contains("#XOR"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#XOR", Math.Round(xor, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }
                    if (itemOBjekt.Contains("#YOR"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#YOR", Math.Round(yor, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }
                    if (itemOBjekt.Contains("#ZOR"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#ZOR", Math.Round(zor, globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                    }

                    // A template line carrying all three angle keys is dropped entirely when A, B
                    // and C all format as "0", so no zero-rotation line is written.
                    if (itemOBjekt.Contains("#A") && itemOBjekt.Contains("#B") && itemOBjekt.Contains("#C"))
                    {
                        if(A==0.0.ToString(nbfi))
                        {
                            if (B == 0.0.ToString(nbfi))
                            {
                                if (C == 0.0.ToString(nbfi))
                                {
                                    continue;
                                }
                            }
                        }
                    }
                    if (itemOBjekt.Contains("#A"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#A", A);
                    }
                    if (itemOBjekt.Contains("#B"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#B", B);
                    }
                    if (itemOBjekt.Contains("#C"))
                    {
                        itemOBjekt = tauscheStringWerte(itemOBjekt, "#C", C);
                    }
                    // "#_B4" does not contain "#B", because the underscore comes first, so it
                    // survives the angle replacement and is handled here with C alone.
                    if (itemOBjekt.Contains("#_B4"))
                    {
                        // Nonzero C: the line is kept with C inserted, and rotationB4_isUsed
                        // records whether it stays active. With multiAxis and both A and B "0",
                        // the line is turned into a comment marked as an alternative and the flag
                        // is false; e.g. A 0, B 0, C 90 → "; alternativ zu 'G7': …90…". Every
                        // other case sets the flag true.
                        if(eineZeilef != 0.0.ToString(nbfi))
                        {
                            itemOBjekt = tauscheStringWerte(itemOBjekt, "#_B4", eineZeilef);
                            if(multiAxis)
                            {
                                if (A == 0.0.ToString(nbfi))
                                {
                                    if (B == 0.0.ToString(nbfi))
                                    {
                                        rotationB4_isUsed = false;
                                        itemOBjekt = "; alternativ zu 'G7': " + itemOBjekt;
                                    }
                                    else
                                    {
                                        rotationB4_isUsed = true;
                                    }
                                }
                                else
                                {
                                    rotationB4_isUsed = true;
                                }
                            }
                            else
                            {
                                rotationB4_isUsed = true;
                            }
                            

                            
                        }
                        else
                        {
                            // C is "0": the line is dropped and the flag cleared.
                            rotationB4_isUsed = false;
                            continue;
                        }
                    }

                    fertigList.Add(itemOBjekt);
                }

                ncCode = fertigList;



            }
            //Tag-Zeile erst nach dem Ersetzen, damit ihre Schlüssel (#XOR, #A, ...) erhalten bleiben
            ncCode.Insert(0, FaceBeginnZeile());
        }

        /// <summary>
        /// String.Replace swaps every occurrence using ordinal matching, so a key that appears
        /// twice in one line is filled twice; the Contains checks before each call only skip lines
        /// without the key.
        /// </summary>
        private String tauscheStringWerte(String item, String alt, String neu)
        {
            return item.Replace(alt, neu);
        }

        /// <summary>
        /// Overwrites all lines with the given array; a later aktualisiereDich discards these and
        /// rebuilds from the template.
        /// </summary>
        public void WorkplanedatenAustauschen(String[] neueDaten)
        {
            ncCode.Clear();
            ncCode.AddRange(neueDaten);
        }

        /// <summary>
        /// Returns a new array, so changes to it do not reach ncCode.
        /// </summary>
        public String[] AlleZeilen()
        {
            return ncCode.ToArray();
        }

        /// <summary>
        /// WorkplaneAusTabelle's no-op version hides this method with new, so it replaces this one
        /// only when the static type is WorkplaneAusTabelle.
        /// </summary>
        public void aktualisiereDich(PPS currentPPS, bool multiAxis)
        {

            headerMitDatenBefuellen(currentPPS, multiAxis);
        }

        /// <summary>
        /// Appends after the existing lines, e.g. after the tag line of a rebuild. WorkplaneDummy's
        /// discarding version applies only through a WorkplaneDummy reference.
        /// </summary>
        public void AddZeile(String dieZeile)
        {
            ncCode.Add(dieZeile);
        }

        /// <summary>
        /// Tolerant equality used by Projekt2Nodes to group operations. It requires the same name
        /// (exact string compare) and that both or neither are a WorkplaneAusTabelle. Then the
        /// x-axis components, z-axis components and origin are each checked with
        /// sindDoubleGleichMitToleranz and rundungsAnzahl 3; the y-axis components are not
        /// compared. Any object that is not a WorkPlaneKomponente gives false.
        /// </summary>
        public override bool Equals(object obj)
        {
            int rundungsAnzahl = 3;

            if (obj is WorkPlaneKomponente)
            {
                WorkPlaneKomponente objComp = obj as WorkPlaneKomponente;

                if (!this.workPlaneName.Equals(objComp.workPlaneName))
                {
                    return false;
                }
                // These two checks make a table workplane unequal to a plain one even with
                // identical geometry, so each opens its own tree node.
                if ((this is WorkplaneAusTabelle) && !(objComp is WorkplaneAusTabelle))
                {
                    return false;
                }
                if ((objComp is WorkplaneAusTabelle) && !(this is WorkplaneAusTabelle))
                {
                    return false;
                }


                if(!ZENLELIN.Utility.DoubleThings.sindDoubleGleichMitToleranz(objComp.xcx, xcx, rundungsAnzahl))
                {
                    return false;
                }
                if (!ZENLELIN.Utility.DoubleThings.sindDoubleGleichMitToleranz(objComp.xcy, xcy, rundungsAnzahl))
                {
                    return false;
                }
                if (!ZENLELIN.Utility.DoubleThings.sindDoubleGleichMitToleranz(objComp.xcz, xcz, rundungsAnzahl))
                {
                    return false;
                }
                if (!ZENLELIN.Utility.DoubleThings.sindDoubleGleichMitToleranz(objComp.zcx, zcx, rundungsAnzahl))
                {
                    return false;
                }
                if (!ZENLELIN.Utility.DoubleThings.sindDoubleGleichMitToleranz(objComp.zcy, zcy, rundungsAnzahl))
                {
                    return false;
                }
                if (!ZENLELIN.Utility.DoubleThings.sindDoubleGleichMitToleranz(objComp.zcz, zcz, rundungsAnzahl))
                {
                    return false;
                }
                if (!ZENLELIN.Utility.DoubleThings.sindDoubleGleichMitToleranz(objComp.xor, xor, rundungsAnzahl))
                {
                    return false;
                }
                if (!ZENLELIN.Utility.DoubleThings.sindDoubleGleichMitToleranz(objComp.yor, yor, rundungsAnzahl))
                {
                    return false;
                }
                if (!ZENLELIN.Utility.DoubleThings.sindDoubleGleichMitToleranz(objComp.zor, zor, rundungsAnzahl))
                {
                    return false;
                }

            }else
            {
                return false;
            }




            

            return true;
        }


    }

    /// <summary>
    /// Workplane whose output is fixed at construction: the VISI and parameterless constructors add
    /// the TABLECALL tag line plus a comment line.
    /// </summary>
    internal class WorkplaneAusTabelle : WorkPlaneKomponente
    {
        public WorkplaneAusTabelle(VISIWorkPlane FromVisi) : base(FromVisi)
        {
            this.AddZeile(this.TableBeginnZeile());
            this.AddZeile("; Aufruf erfolgt aus Nullpunkt Tabelle");
        }

        /// <summary>
        /// Adds no lines; CloneAndTransform adds the two table lines itself after calling this
        /// constructor.
        /// </summary>
        public WorkplaneAusTabelle(Punkt3D origin, Vektor xAchse, Vektor yAchse, Vektor zAchse, String Name) : base(origin, xAchse, yAchse, zAchse, Name)
        {
        }

        public WorkplaneAusTabelle() : base()
        {
            this.AddZeile(this.TableBeginnZeile());
            this.AddZeile("; Aufruf erfolgt aus Nullpunkt Tabelle");
        }

        /// <summary>
        /// The FACE_BEGIN line with the keyword swapped, so it shows the name and geometry current
        /// at the call; in the constructors, the base constructor has already set them.
        /// </summary>
        public String TableBeginnZeile()
        {
            String tableFace = FaceBeginnZeile().Replace("FACE_BEGIN", "TABLECALL_BEGIN");


            return tableFace;
        }

        /// <summary>
        /// neuer Workplane aufgrund der übergebenen Matrix
        /// </summary>
        /// <param name="mat">matrix vom Typ <see cref="VISIMatrix"/></param>
        /// <returns></returns>
        public WorkplaneAusTabelle CloneAndTransform(VISIMatrix mat)
        {
            // The origin is scaled by 0.001 for VISI, transformed, then scaled back by 1000, while
            // the axes go through unscaled as vectors. Example: xor 100 becomes 0.1; a matrix
            // shifting x by 0.05 gives 0.15, which becomes 150.
            VISIPoint neuerOrigin = new VISIPoint() as VISIPoint;
            neuerOrigin.Put(this.xor * 0.001, this.yor * 0.001, this.zor * 0.001);
            neuerOrigin = WorkplaneTransformations.transformierePunktMitMatrix(neuerOrigin, mat);
            Punkt3D neuerOriginAsPunkt3d = new Punkt3D(neuerOrigin.X * 1000, neuerOrigin.Y * 1000, neuerOrigin.Z * 1000);

            VISIVector temp1 = new VISIVector() as VISIVector;
            temp1.Put(this.XAchse.CX, this.XAchse.CY, this.XAchse.CZ);
            temp1 = WorkplaneTransformations.transformiereVektorMitMatrix(temp1, mat);
            Vektor neueXAchse = new Vektor(temp1.CX, temp1.CY, temp1.CZ);

            VISIVector temp2 = new VISIVector() as VISIVector;
            temp2.Put(this.YAchse.CX, this.YAchse.CY, this.YAchse.CZ);
            temp2 = WorkplaneTransformations.transformiereVektorMitMatrix(temp2, mat);
            Vektor neueYAchse = new Vektor(temp2.CX, temp2.CY, temp2.CZ);


            VISIVector temp3 = new VISIVector() as VISIVector;
            temp3.Put(this.ZAchse.CX, this.ZAchse.CY, this.ZAchse.CZ);
            temp3 = WorkplaneTransformations.transformiereVektorMitMatrix(temp3, mat);
            Vektor neueZAchse = new Vektor(temp3.CX, temp3.CY, temp3.CZ);


            // The clone comes from the Punkt3D constructor, so its matrices are null; its table
            // lines are built from the new geometry.
            WorkplaneAusTabelle klon = new WorkplaneAusTabelle(neuerOriginAsPunkt3d, neueXAchse, neueYAchse, neueZAchse, this.workPlaneName);
            klon.AddZeile(klon.TableBeginnZeile());
            klon.AddZeile("; Aufruf erfolgt aus Nullpunkt Tabelle");
            return klon;
        }

        /// <summary>
        /// Because new hides the base method, this no-op runs only through a WorkplaneAusTabelle
        /// reference. Through a WorkPlaneKomponente reference, the base rebuild clears the table
        /// lines and fills in the template instead.
        /// </summary>
        public new void aktualisiereDich(PPS currentPPS, bool multiAxis)
        {
            //macht zur zeit gar nix
        }

        /// <summary>
        /// Prefixes the base text so table workplanes can be told apart in the tree, where the
        /// object itself is the node header.
        /// </summary>
        public override string ToString()
        {
            return "TABLECALL: " + base.ToString();
        }

    }


    /// <summary>
    /// Adds nothing but the label; the tree shows this object through its ToString.
    /// </summary>
    class ProjektNullPunkt : WorkPlaneKomponente
    {
        public ProjektNullPunkt() : base()
        {

        }

        public ProjektNullPunkt(VISIWorkPlane FromVisi) : base(FromVisi)
        {

        }

        public override string ToString()
        {
            return "Projekt Nullpunkt: " + this.workPlaneName;
        }
    }

    /// <summary>
    /// Kann man verwenden, wenn man vor der ersten Operatrion keine G7-Programmzeile haben möchte
    /// </summary>
    class WorkplaneDummy :WorkPlaneKomponente
    {
        /// <summary>
        /// Discards the line, but only when called through a WorkplaneDummy reference; calls
        /// through a base-typed reference still append to ncCode.
        /// </summary>
        public new void AddZeile(String dieZeile)
        {
            //mache nichts
        }

        /// <summary>
        /// Returns a new empty array on each call, again only through a WorkplaneDummy reference.
        /// </summary>
        public new String[] AlleZeilen()
        {
            String[] res = new string[0];
            return res;
        }

    }





    /// <summary>
    /// Builds the WPF tree for a project: a root for the project, a node for its ProjektNullpunkt,
    /// one for the machine name, then workplane nodes that hold the operations.
    /// </summary>
    static class Projekt2Nodes
    {
        public static System.Windows.Controls.TreeViewItem getNodesFromProject(Projekt myProjekt)
        {

            return getNodesFromProjectClassic(myProjekt);
        }

        /// <summary>
        /// Example: operations on workplanes P, P, Q, P give the nodes P (two operations), Q (one)
        /// and P (one). Only consecutive runs merge, because each operation is compared with the
        /// last workplane node alone.
        /// </summary>
        private static System.Windows.Controls.TreeViewItem getNodesFromProjectClassic(Projekt myProjekt)
        {



            // Node of the last workplane seen; null until the first operation, which always opens
            // a node.
            System.Windows.Controls.TreeViewItem CurrentWorkplaneItem = null;






            // Header and Tag both hold the project, so the tree shows its ToString and the object
            // can be read back from Tag.
            System.Windows.Controls.TreeViewItem eineKomponente_temp = new System.Windows.Controls.TreeViewItem();


            eineKomponente_temp.Header = myProjekt;
            eineKomponente_temp.Tag = myProjekt;

            eineKomponente_temp.FontFamily = new System.Windows.Media.FontFamily("Arial");
            eineKomponente_temp.FontSize = 12;
            eineKomponente_temp.FontStyle = System.Windows.FontStyles.Italic;
            eineKomponente_temp.FontWeight = System.Windows.FontWeights.Normal;


            System.Windows.Controls.TreeViewItem projektnullpunktnode = new System.Windows.Controls.TreeViewItem();

            projektnullpunktnode.Header = myProjekt.ProjektNullpunkt;
            projektnullpunktnode.Tag = myProjekt.ProjektNullpunkt;

            projektnullpunktnode.FontFamily = new System.Windows.Media.FontFamily("Arial");
            projektnullpunktnode.FontSize = 12;
            projektnullpunktnode.FontStyle = System.Windows.FontStyles.Normal;
            projektnullpunktnode.FontWeight = System.Windows.FontWeights.Normal;



            eineKomponente_temp.Items.Add(projektnullpunktnode);


            System.Windows.Controls.TreeViewItem machinenBezeichnung = new System.Windows.Controls.TreeViewItem();

            machinenBezeichnung.Header = myProjekt.MachineFullName;
            // The Tag is a newly created Machine, not one taken from the project.
            machinenBezeichnung.Tag = new Machine();

            machinenBezeichnung.FontFamily = new System.Windows.Media.FontFamily("Arial");
            machinenBezeichnung.FontSize = 12;
            machinenBezeichnung.FontStyle = System.Windows.FontStyles.Normal;
            machinenBezeichnung.FontWeight = System.Windows.FontWeights.Normal;


            eineKomponente_temp.Items.Add(machinenBezeichnung);






            foreach (var eineOp in myProjekt.AlleOperationen)
            {
                if (CurrentWorkplaneItem == null)
                {
                    CurrentWorkplaneItem = getWorkplaneAsTreeViewItemFromOP(eineOp);
                    // An OperationsDummy still opens or continues a workplane node but gets no
                    // leaf, so a workplane node may have no children.
                    if (!(eineOp is OperationsDummy))
                    {
                        CurrentWorkplaneItem.Items.Add(KomponenteToTreeviewitem(eineOp));
                    }
                    eineKomponente_temp.Items.Add(CurrentWorkplaneItem);



                }
                else
                {
                    // The Tag holds the workplane object that getWorkplaneAsTreeViewItemFromOP put
                    // there.
                    WorkPlaneKomponente currentWorkplane = CurrentWorkplaneItem.Tag as WorkPlaneKomponente;
                    if (aktuelleOPHatGleicheWorkPlaneWieCurrentWorkplane(eineOp, currentWorkplane))
                    {
                        if (!(eineOp is OperationsDummy))
                        {
                            CurrentWorkplaneItem.Items.Add(KomponenteToTreeviewitem(eineOp));
                        }
                    }
                    else
                    {
                        // A differing workplane opens a new node even if an earlier node holds an
                        // equal workplane.
                        CurrentWorkplaneItem = getWorkplaneAsTreeViewItemFromOP(eineOp);
                        if (!(eineOp is OperationsDummy))
                        {
                            CurrentWorkplaneItem.Items.Add(KomponenteToTreeviewitem(eineOp));
                        }
                        eineKomponente_temp.Items.Add(CurrentWorkplaneItem);
                    }
                }

            }



            // Expands every level so all operations are visible at once.
            eineKomponente_temp.ExpandSubtree();
            return eineKomponente_temp;
        }






        /// <summary>
        /// Calls the virtual Equals on the operation's workplane, so the tolerant comparison of
        /// WorkPlaneKomponente applies.
        /// </summary>
        private static bool aktuelleOPHatGleicheWorkPlaneWieCurrentWorkplane(Operation op, WorkPlaneKomponente currentWorkplane)
        {
            if (op.WorkplaneDerOP.Equals(currentWorkplane))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same font settings for every leaf; Header and Tag both hold the component.
        /// </summary>
        private static System.Windows.Controls.TreeViewItem KomponenteToTreeviewitem(INCKomponent komponente)
        {
            System.Windows.Controls.TreeViewItem treeview_item = new System.Windows.Controls.TreeViewItem();

            treeview_item.Header = komponente;
            treeview_item.Tag = komponente;


            treeview_item.FontFamily = new System.Windows.Media.FontFamily("Arial");
            treeview_item.FontSize = 12;
            treeview_item.FontWeight = System.Windows.FontWeights.Normal;
            treeview_item.FontStyle = System.Windows.FontStyles.Normal;

            return treeview_item;
        }




        /// <summary>
        /// The node's Tag is the operation's workplane, which the grouping loop reads back for the
        /// next comparison.
        /// </summary>
        private static System.Windows.Controls.TreeViewItem getWorkplaneAsTreeViewItemFromOP(Operation op)
        {
            return KomponenteToTreeviewitem(op.WorkplaneDerOP);
        }


    }





}
