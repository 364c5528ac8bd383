/*
 * Turns a measurement project into files for one chosen target format. The public entry point maps
 * the format value to a private helper. Each helper creates the matching IPP exporter, hands it
 * the project and an output path, and returns FileInfo entries for the files the caller should
 * expect. Several helpers first reject projects without measurement points, and several replace
 * the path's suffix before exporting, so the written name can differ from the one passed in. The
 * class keeps no state; the Wenzel and Mitutoyo helpers read their suffix from static
 * configuration, and the returned FileInfo objects are built from paths without checking that the
 * files exist.
 */
using System;
using System.IO;
using System.Collections.Generic;

using MessenPP;
using DatenModell;
using DatenModell.Utility;
using vCheckTabProjekt.Formate;

namespace EdmManagerTabProjekt
{
    static class ProzessViewExportManager
    {
        /// <summary>
        /// Branches are tested top to bottom and the first match returns. A format not listed here
        /// yields an empty list rather than an exception, so callers must read an empty result as
        /// "nothing written". Exceptions from a helper or exporter pass straight through to the
        /// caller, such as the ArgumentException for a project without points.
        /// </summary>
        public static List<FileInfo> speichereInFormat(Formattyp format, string fullFileNameWithExtension, MessProjekt MessP)
        {
            if (format == Formattyp.Heidenhain530)
            {
                return speichereHeidehain530(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.Heidenhain640)
            {
                return speichereHeidehain640(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.RoedersText)
            {
                return speichereRoedersText(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.RoedersNC4)
            {
                return speichereRoedersNCTyp4(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.RoedersNC2)
            {
                return speichereRoedersNCTyp2(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.Csv)
            {
                return speichereCSV(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.AndronicThoma)
            {
                return speichereAndronic(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.AndronicThoma_EDM)
            {
                return speichereAndronicEDM(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.Makino)
            {
                return speichereMakino(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.Wenzel)
            {
                return speichereWenzel(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.WenzelDmis)
            {
                return speichereWenzelDmis(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.Mitutoyo)
            {
                return speichereMitutoyo(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.ZK_Messsystem_HÖndok_Testbetrieb)
            {
                return speichereZimmer_Welrelin(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.Quindos)
            {
                return speichereQuindos(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.Sinumeric_SiemensEchtzeit_PP)
            {
                return speichereSinumericPP(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.Sinumeric_MatrixGenerator)
            {
                return speichereSinumericMatrixGenerator(fullFileNameWithExtension, MessP);
            }
            else if (format == Formattyp.BestFitAusgabe)
            {
                // Best-fit output bypasses the IPP exporters and serializes the whole project to
                // the path as given, so the single returned entry names exactly that path.
                MessProjektSerialisierer.Serialize(MessP, fullFileNameWithExtension);
                return new List<FileInfo>() { new FileInfo(fullFileNameWithExtension) };
            }
            else
            {
                // Reached for every other format value; no file is written and no error is raised.
                return new List<FileInfo>();
            }
        }

        private static List<FileInfo> speichereSinumericPP(String fullFileNameWithExtension, MessProjekt MessP)
        {
            // The Sinumeric real-time export needs measurement points; without them it throws
            // before any exporter is created or any file is touched.
            if ( ! MessP.HatMesspunkte )
            {
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");
            }

            List<FileInfo> DateiListe = new List<FileInfo>();

            IPP eingabeXML = new SinumericPP();

            // The entry is added before export runs, but if export throws the list is never
            // returned, so this order does not change the result.
            DateiListe.Add(new FileInfo(fullFileNameWithExtension));

            eingabeXML.export(fullFileNameWithExtension, MessP);

            return DateiListe;
        }

        /// <summary>
        /// Unlike the real-time Sinumeric export, the matrix generator runs without the
        /// measurement-point check and writes to the path unchanged.
        /// </summary>
        private static List<FileInfo> speichereSinumericMatrixGenerator(String fullFileNameWithExtension, MessProjekt MessP)
        {
            List<FileInfo> DateiListe = new List<FileInfo>();

            IPP eingabeXML = new SinumericMatrixGenerator();

            DateiListe.Add(new FileInfo(fullFileNameWithExtension));

            eingabeXML.export(fullFileNameWithExtension, MessP);

            return DateiListe;
        }

        private static List<FileInfo> speichereWenzelDmis(String filename, MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
            {
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");
            }

            List<FileInfo> DateiListe = new List<FileInfo>();
            // The suffix is replaced by .dmi before export, and this rewritten path is used both
            // for writing and in the returned list, so the caller learns the real file name rather
            // than the one it passed.
            string filenameMessen = StringHelper.ChangeSuffix(filename, ".dmi");

            IPP eingabeXML = new Wenzel_Messen_Dmis();

            eingabeXML.export(filenameMessen, MessP);

            DateiListe.Add(new FileInfo(filenameMessen));

            return DateiListe;
        }

        private static List<FileInfo> speichereHHMatrixGenerator530(String filename, MessProjekt MessP)
        {
            List<FileInfo> DateiListe = new List<FileInfo>();
            IPP eingabeXML = new HeidenHainMatrixGenerator530();
            eingabeXML.export(filename, MessP);
            DateiListe.Add(new FileInfo(filename));
            return DateiListe;
        }

        private static List<FileInfo> speichereHHMatrixGenerator640(String filename, MessProjekt MessP)
        {
            List<FileInfo> DateiListe = new List<FileInfo>();
            IPP eingabeXML = new HeidenHainMatrixGenerator640();
            eingabeXML.export(filename, MessP);
            DateiListe.Add(new FileInfo(filename));
            return DateiListe;
        }

        private static List<FileInfo> speichereHeidenHainKalibrierKugel530(String filename, MessProjekt MessP)
        {
            List<FileInfo> DateiListe = new List<FileInfo>();
            IPP eingabeXML = new HeidenHainKalibrierenMitKugel530();

            eingabeXML.export(filename, MessP);

            DateiListe.Add(new FileInfo(filename));

            return DateiListe;
        }

        private static List<FileInfo> speichereHeidenHainKalibrierKugel640(String filename, MessProjekt MessP)
        {
            List<FileInfo> DateiListe = new List<FileInfo>();
            IPP eingabeXML = new HeidenHainKalibrierenMitKugel640();

            eingabeXML.export(filename, MessP);

            DateiListe.Add(new FileInfo(filename));

            return DateiListe;
        }

        private static List<FileInfo> speichereHeidenHainMatrixPP530(String filename, MessProjekt MessP)
        {
            List<FileInfo> DateiListe = new List<FileInfo>();
            IPP eingabeXML = new HeidenHainKalibrierenMitMatrix530();

            eingabeXML.export(filename, MessP);

            DateiListe.Add(new FileInfo(filename));

            return DateiListe;
        }

        private static List<FileInfo> speichereHeidenHainMatrixPP640(String filename, MessProjekt MessP)
        {
            List<FileInfo> DateiListe = new List<FileInfo>();
            IPP eingabeXML = new HeidenHainKalibrierenMitMatrix640();

            eingabeXML.export(filename, MessP);

            DateiListe.Add(new FileInfo(filename));

            return DateiListe;
        }

        /// <summary>
        /// Used for the ZK measurement-system format; it exports to the unchanged path, has no
        /// measurement-point check, and returns that path as the only entry.
        /// </summary>
        private static List<FileInfo> speichereZimmer_Welrelin(String filename, MessProjekt MessP)
        {
            List<FileInfo> DateiListe = new List<FileInfo>();
            IPP eingabeXML = new ZK_EDM_MH_Taktil();

            eingabeXML.export(filename, MessP);

            DateiListe.Add(new FileInfo(filename));

            return DateiListe;
        }

        /// <summary>
        /// Quindos works the same way as the plain exports below: unchanged path, no point check,
        /// one entry.
        /// </summary>
        private static List<FileInfo> speichereQuindos(String filename, MessProjekt MessP)
        {
            IPP quindosPP = new QuindosPP();
            quindosPP.export(filename, MessP);

            return new List<FileInfo>() { new FileInfo(filename) };
        }

        static List<FileInfo> speichereErowa(String filename, MessProjekt MessP)
        {
            IPP erowaPP = new ErowaPP();
            erowaPP.export(filename, MessP);

            return new List<FileInfo>() { new FileInfo(filename) };
        }

        /// <summary>
        /// After the point check and the export, three entries are returned in a fixed order: the
        /// .Tab table, then the _calc.Tab table, then the program at the given path. Both table
        /// names are derived from the path through ChangeSuffix, and nothing here checks that they
        /// were written. Callers that index the list therefore find the program last.
        /// </summary>
        private static List<FileInfo> speichereHeidehain530(String filename, MessProjekt MessP)
        {
            if ( ! MessP.HatMesspunkte )
            {
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");
            }

            List<FileInfo> DateiListe = new List<FileInfo>();

            IPP eingabeXML = new HeidenhainPP530();

            eingabeXML.export(filename, MessP);

            // The full namespace is spelled out here, although StringHelper is also reachable
            // through the using directive. The behaviour is the same as the shorter calls
            // elsewhere in the class.
            DateiListe.Add(new FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".Tab")));
            DateiListe.Add(new FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, "_calc.Tab")));
            DateiListe.Add(new FileInfo(filename));

            return DateiListe;
        }

        private static List<FileInfo> speichereHeidehain530Zyklus3(String filename, MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
            {
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");
            }

            List<FileInfo> DateiListe = new List<FileInfo>();

            IPP eingabeXML = new HeidenhainPP530Zyklus3();

            eingabeXML.export(filename, MessP);

            DateiListe.Add(new FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".Tab")));
            DateiListe.Add(new FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, "_calc.Tab")));
            DateiListe.Add(new FileInfo(filename));

            return DateiListe;
        }

        /// <summary>
        /// This gives the same three-entry result in the same order as the 530 variant and only
        /// swaps in the 640 exporter, so any change to the file list must be made in both methods.
        /// </summary>
        private static List<FileInfo> speichereHeidehain640(String filename, MessProjekt MessP)
        {
            if ( ! MessP.HatMesspunkte )
            {
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");
            }

            List<FileInfo> DateiListe = new List<FileInfo>();

            IPP eingabeXML = new HeidenhainPP640();

            eingabeXML.export(filename, MessP);

            DateiListe.Add(new FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".Tab")));
            DateiListe.Add(new FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, "_calc.Tab")));
            DateiListe.Add(new FileInfo(filename));

            return DateiListe;
        }

        private static List<FileInfo> speichereHeidehain640C444(String filename, MessProjekt MessP)
        {
            if ( ! MessP.HatMesspunkte )
            {
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");
            }

            List<FileInfo> DateiListe = new List<FileInfo>();

            IPP eingabeXML = new HeidenhainPP640Cyc444();

            eingabeXML.export(filename, MessP);

            DateiListe.Add(new FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".Tab")));
            DateiListe.Add(new FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, "_calc.Tab")));
            DateiListe.Add(new FileInfo(filename));

            return DateiListe;
        }

        /// <summary>
        /// Both Roeders NC variants write to the path with its suffix replaced by .tab, not to the
        /// path received, and return only that file.
        /// </summary>
        private static List<FileInfo> speichereRoedersNCTyp4(String fullFileName, MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
            {
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");
            }

            // The exporter receives this rewritten name, so a caller passing a path ending in .nc
            // gets back a list naming the .tab file instead.
            string fullfileNameEinlesen = StringHelper.ChangeSuffix(fullFileName, ".tab");

            List<FileInfo> DateiListe = new List<FileInfo>();

            IPP eingabeXML = new RoedersNcPP();

            eingabeXML.export(fullfileNameEinlesen, MessP);

            DateiListe.Add(new FileInfo(fullfileNameEinlesen));

            return DateiListe;
        }

        /// <summary>
        /// This flow is identical to the type 4 export except for the exporter class, so changes to
        /// path handling or the point check belong in both methods.
        /// </summary>
        private static List<FileInfo> speichereRoedersNCTyp2(String fullFileName, MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
            {
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");
            }

            string fullfileNameEinlesen = StringHelper.ChangeSuffix(fullFileName, ".tab");

            List<FileInfo> DateiListe = new List<FileInfo>();

            IPP eingabeXML = new RoedersNcPPAeltereSteuerung();

            eingabeXML.export(fullfileNameEinlesen, MessP);

            DateiListe.Add(new FileInfo(fullfileNameEinlesen));

            return DateiListe;
        }

        private static List<FileInfo> speichereRoedersText(String fullFileName, MessProjekt MessP)
        {
            // The text export changes the suffix to _P.txt through ChangeSuffix. Unlike the
            // Roeders NC exports, it runs without a measurement-point check.
            string fullfileNameEinlesen = StringHelper.ChangeSuffix(fullFileName, "_P.txt");

            IPP eingabeXML = new RoedersExportText();

            eingabeXML.export(fullfileNameEinlesen, MessP);

            return new List<FileInfo>() { new FileInfo(fullfileNameEinlesen) };
        }

        /// <summary>
        /// The CSV, Andronic, Andronic EDM and Makino exports all write to the unchanged path and
        /// return it as their single entry. None of them checks for measurement points here, so an
        /// empty project reaches the exporter.
        /// </summary>
        private static List<FileInfo> speichereCSV(String filename, MessProjekt MessP)
        {
            IPP einlesenXML = new CSVPP();
            einlesenXML.export(filename, MessP);

            return new List<FileInfo>() { new FileInfo(filename) };
        }

        private static List<FileInfo> speichereAndronicEDM(String filename, MessProjekt MessP)
        {
            IPP einlesenXML = new AndronicEDMPP();
            einlesenXML.export(filename, MessP);

            return new List<FileInfo>() { new FileInfo(filename) };
        }

        private static List<FileInfo> speichereAndronic(String filename, MessProjekt MessP)
        {
            IPP einlesenXml = new AndronicPP();
            einlesenXml.export(filename, MessP);

            return new List<FileInfo>() { new FileInfo(filename) };
        }

        private static List<FileInfo> speichereAndronicSplit(String filename, MessProjekt MessP)
        {
            IPP einlesenXml = new AndronicPPsplit();
            einlesenXml.export(filename, MessP);

            return new List<FileInfo>() { new FileInfo(filename) };
        }

        private static List<FileInfo> speichereMakino(String filename, MessProjekt MessP)
        {
            IPP einlesenXml = new MakinoPP();
            einlesenXml.export(filename, MessP);

            return new List<FileInfo>() { new FileInfo(filename) };
        }

        /// <summary>
        /// This export rejects projects without points, then writes to the path with its suffix
        /// replaced by the configured Wenzel measuring extension.
        /// </summary>
        private static List<FileInfo> speichereWenzel(String filename, MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
            {
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");
            }

            List<FileInfo> DateiListe = new List<FileInfo>();
            // The suffix is read from static configuration at call time, so changing that setting
            // changes both the file written and the name returned.
            string filenameMessen = StringHelper.ChangeSuffix(filename, globalConfigWenzel.DateiendungMessen);

            IPP eingabeXML = new Wenzel_Messen();

            eingabeXML.export(filenameMessen, MessP);

            DateiListe.Add(new FileInfo(filenameMessen));

            return DateiListe;
        }

        /// <summary>
        /// This mirrors the Wenzel export: the point check comes first, then the configured
        /// Mitutoyo suffix replaces the path's suffix. That rewritten path is both passed to the
        /// exporter and returned.
        /// </summary>
        private static List<FileInfo> speichereMitutoyo(String filename, MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
            {
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");
            }

            List<FileInfo> DateiListe = new List<FileInfo>();
            string filenameMessen = StringHelper.ChangeSuffix(filename, globalConfigMitutoyo.DateiendungMessen);

            IPP eingabeXML = new Mitutoyo_Messen();

            eingabeXML.export(filenameMessen, MessP);

            DateiListe.Add(new FileInfo(filenameMessen));

            return DateiListe;
        }
    }
}
