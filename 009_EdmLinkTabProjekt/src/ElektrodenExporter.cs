/*
 * Maps each export type to a save-dialog filter, a post-processor type and an identifier string,
 * and runs the matching post-processor. createFilterString concatenates the filters in a fixed
 * order; the description the user picked is matched back to a type by
 * getExportTypFromFilterstring. exportiereElektrodenListe then creates the post-processor by
 * reflection and calls it through whichever of two interfaces it implements.
 */
using EDM_Datenmodell;
using static EDM_Datenmodell.VisiXML;
using EDM_PostProcessoren;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using VisiElektrodeData;

namespace EdmLinkTabProjekt
{
    internal static class ElektrodenExporter
    {
        /// <summary>
        /// Every filter except the last ends in "|" so that the entries can be concatenated; each
        /// identifier must occur in its own filter's description for the reverse lookup to work.
        /// </summary>
        private static List<ExportInfos> exportDictionary = new List<ExportInfos>()
        {
            new ExportInfos(ExportTypen.AGIE_DB74,         "DP Control 7.4 (*.xmlj)|*.xmlj|", typeof(agie_pp_DPControl_V745), "DP Control 7.4"),
            new ExportInfos(ExportTypen.AGIE_DB70,         "DP Control 7.0 (*.xmlj)|*.xmlj|", typeof(agie_pp_DPControl_V700V2), "DP Control 7.0"),
            new ExportInfos(ExportTypen.AGIE_HMI,          "AC FORM HMI (*.xmlj)|*.xmlj|", typeof(agie_pp_HMI), "AC FORM HMI"),
            new ExportInfos(ExportTypen.AGIE_Vision,       "Vision Win (*.sbc)|*.sbc|", typeof(agie_vision2_pp), "Vision Win"),
            new ExportInfos(ExportTypen.AGIE_VisionOs2,    "Vision Os2 (*.sbc)|*.sbc|", typeof(agie_visionOs2_pp), "Vision Os2"),
            new ExportInfos(ExportTypen.OPS,               "OPS Multiprog PowerSparkEditor (*.ing)|*.ing|", typeof(ops_pp), "OPS Multiprog"),
            new ExportInfos(ExportTypen.EXERON,            "Exeron (*.xml)|*.xml|", typeof(exeron_pp), "Exeron"),
            new ExportInfos(ExportTypen.Mitsubishi,        "Mitsubishi (*.edm)|*.edm|", typeof(Mitsubishi_PP), "Mitsubishi"),
            new ExportInfos(ExportTypen.ZimmerWelrelin,       "Zimmer Welrelin (*.xml)|*.xml|", typeof(ZK_PP), "Zimmer Welrelin"),
            new ExportInfos(ExportTypen.ElektrodenReport,  "Elektroden Report (*.xlsx)|*.xlsx|", typeof(Report_PP), "Report"),
            new ExportInfos(ExportTypen.Undefiniert,       "Alle (*.*)|*.*", null, "Alle")
        };


        /// <summary>
        /// Every ExportTypen value has exactly one entry in the list, so Find returns a match for
        /// every enum value.
        /// </summary>
        private static string getFilterString(this ExportTypen typ)
        {
            return exportDictionary.Find(info => info.Typ == typ).Filter;
        }

        private static string getIdentifyerString(this ExportTypen typ)
        {
            return exportDictionary.Find(info => info.Typ == typ).Identifyer;
        }

        private static Type getPPType(this ExportTypen typ)
        {
            return exportDictionary.Find(info => info.Typ == typ).PPTyp;
        }

        /// <summary>
        /// Resolves the format from the chosen description, creates the post-processor and returns
        /// the files it reports; an undefined format or an unknown post-processor interface yields
        /// an empty list.
        /// </summary>
        public static List<FileInfo> exportiereElektrodenListe(string fileName, string filterName, List<ElektrodenDaten> elektrodenListe, List<VisiXML.Werkstueck> werkstückListe, string FullFileNameToVisiXML)
        {
            ExportTypen typEnum = getExportTypFromFilterstring(filterName);

            // Undefiniert has no post-processor type, so the catch-all filter never creates one.
            if (typEnum == ExportTypen.Undefiniert) 
                return new List<FileInfo>();


            // Needs a public parameterless constructor on the post-processor type.
            object obj = Activator.CreateInstance(getPPType(typEnum));

            //falls vorhanden testweise type cast durchführen - verliert statisches Handling
            if(obj is EDM_PP)
                return (obj as EDM_PP).exportierePP(elektrodenListe, werkstückListe, fileName);

            // Instances that also implement EDM_PP have already returned above; this kind gets the
            // project reparsed from the source XML and only the names of the selected electrodes.
            if (obj is EDM_PP_V2)
            {
                /*
            Bug im EDM_Datenmodell=> Elektronamen müssen manuell angepasst werden.
            Ganz primitive Methode, die nicht funktionieren würde, wenn die Namen im Solid ausgelassen werden (zb. 01a, 04b, o1 und 02)
            Ohne Ergänzung der Namen im solid springt jedoch der automatikPointer ins nirvana => Exception
            */
                Projekt fileProject = ElektrodeXMLParser.parseVisiXML(FullFileNameToVisiXML);
                List<string> eleNamen = new List<string>();
                foreach (ElektrodenDaten ele in elektrodenListe)
                    eleNamen.Add(ele.Name);

                return (obj as EDM_PP_V2).exportierePP(fileProject, fileName, eleNamen.ToArray());
            }
            // A post-processor implementing neither interface produces no files.
            return new List<FileInfo>();
        }

        /// <summary>
        /// The concatenation order sets the dialog's FilterIndex: the first type added is index 1
        /// and the report is index 10. The trailing "|" of the last entry is cut so the filter ends
        /// on a pattern.
        /// </summary>
        public static string createFilterString()
        {
            string filterString = "";

            filterString += getFilterString(ExportTypen.AGIE_Vision) + getFilterString(ExportTypen.AGIE_VisionOs2);
            filterString += getFilterString(ExportTypen.AGIE_DB74) + getFilterString(ExportTypen.AGIE_DB70);
            filterString += getFilterString(ExportTypen.AGIE_HMI);
            filterString += getFilterString(ExportTypen.OPS);
            filterString += getFilterString(ExportTypen.EXERON);
            filterString += getFilterString(ExportTypen.Mitsubishi);
            filterString += getFilterString(ExportTypen.ZimmerWelrelin);
            filterString += getFilterString(ExportTypen.ElektrodenReport);
            if (filterString.EndsWith("|"))
                filterString = filterString.Remove(filterString.Length - 1, 1);

            return filterString;
        }

        /// <summary>
        /// Walks the enum in declaration order and returns the first type whose identifier occurs
        /// in the text, case-sensitively; with a description containing two identifiers the earlier
        /// enum member wins.
        /// </summary>
        public static ExportTypen getExportTypFromFilterstring(string filterstring)
        {
            foreach (ExportTypen typ in Enum.GetValues(typeof(ExportTypen)))
            {
                if (filterstring.Contains(getIdentifyerString(typ)))
                    return typ;
            }
            return ExportTypen.Undefiniert;
        }
    }

    /// <summary>
    /// The declaration order is the order in which getExportTypFromFilterstring tests the
    /// identifiers, and Undefiniert is last.
    /// </summary>
    internal enum ExportTypen
    {
        AGIE_Vision, AGIE_VisionOs2, AGIE_DB74, AGIE_DB70, AGIE_HMI, OPS, EXERON, Mitsubishi, ZimmerWelrelin, ElektrodenReport, Undefiniert
    }

    /// <summary>
    /// One row of the export table: type, dialog filter entry, post-processor type (null for
    /// Undefiniert) and the identifier used for matching.
    /// </summary>
    internal class ExportInfos
    {
        public ExportInfos(ExportTypen typ, string filter, Type pPTyp, string identifyer)
        {
            Typ = typ;
            Filter = filter;
            PPTyp = pPTyp;
            Identifyer = identifyer;
        }

        public ExportTypen Typ { get; private set; }
        public string Filter { get; private set; }
        public Type PPTyp { get; private set; }
        public string Identifyer { get; private set; }
    }
}
