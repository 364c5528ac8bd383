/*
 * Checks FormatFilter for the save and export dialogs. For each combination of the three
 * licence-group flags, getCompleteFilterString fills a Formattyp list and returns a pipe-separated
 * filter whose pairs line up with that list. Alias enum names must equal their main values,
 * numeric lookups must resolve known format numbers, and unknown numbers must be rejected.
 * Parallel test execution is switched off for the whole assembly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DatenModell;
using vCheckTabProjekt.Formate;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Export.Tests
{
    /// <summary>
    /// Die Formatwahl des Speichern-Dialogs (027) und des Export-Dialogs (008): Filter und Formatliste je Lizenzgruppe
    /// </summary>
    public class FormatFilterTests
    {
        /// <summary>
        /// The list is filled through ref by getCompleteFilterString; splitting the returned string
        /// on '|' yields display text and pattern alternately.
        /// </summary>
        private static List<Formattyp> formate(bool I, bool II, bool III, out string[] filter)
        {
            var liste = new List<Formattyp>();
            filter = FormatFilter.getCompleteFilterString(I, II, III, ref liste).Split('|');
            return liste;
        }

        // Formate der Gruppe mit ihren Endungen (Standard-Einstellungen)
        public static IEnumerable<object[]> Gruppen()
        {
            // Row layout: three group flags, the group's formats, their extensions in the same
            // order, the formats expected after the always-allowed ones, and those extensions with
            // a leading space.
            yield return new object[] { true, false, false, new[] { Formattyp.Calypso, Formattyp.Csv, Formattyp.Hexagon, Formattyp.HexagonPreset, Formattyp.Wenzel, Formattyp.Mitutoyo, Formattyp.Erowa },
                ".csv .csv .ini .txt .csv .csv .txt", new Formattyp[0], "" };
            yield return new object[] { false, true, false, new[] { Formattyp.HeidenHain530, Formattyp.HeidenHain640, Formattyp.RoedersUSOFT, Formattyp.RoedersText,
                Formattyp.RoedersNCTyp4, Formattyp.RoedersNCTyp2, Formattyp.RoedersCALYPSO, Formattyp.Andronic, Formattyp.AndronicSplit },
                ".h .h .xml .txt .tab .tab .xml .PRB .PRB", new Formattyp[0], "" };
            // Only group III adds formats behind the always-allowed four: HeidenHain530Zyklus3 and
            // HeidenHain640CYC444, both .h.
            yield return new object[] { false, false, true, new[] { Formattyp.Calypso2019, Formattyp.Quindos, Formattyp.WenzelDmis, Formattyp.Makino, Formattyp.AndronicEDM,
                Formattyp.Zimmer_Welrelin, Formattyp.Zimmer_Welrelin_Preset, Formattyp.Sinumeric, Formattyp.SinumericMatrixGenerator, Formattyp.HHMatrixGenerator530,
                Formattyp.HHMatrixGenerator640, Formattyp.HeidenHainKalibrierKugel530, Formattyp.HeidenHainKalibrierKugel640, Formattyp.HeidenHainMatrixPP530, Formattyp.HeidenHainMatrixPP640 },
                ".xml .txt .dmi .nc .PRB .txt .xml .mpf .mpf .h .h .h .h .h .h", new[] { Formattyp.HeidenHain530Zyklus3, Formattyp.HeidenHain640CYC444 }, " .h .h" };
            // With no group enabled, only the four always-allowed formats remain and both group
            // strings are empty.
            yield return new object[] { false, false, false, new Formattyp[0], "", new Formattyp[0], "" };
        }

        // Jede Gruppe bringt ihre Formate vor die immer erlaubten (VISI-CAD und Messprojekt), V-Check III zwei weitere dahinter;
        // der gewählte FilterIndex zeigt auf das Format an derselben Stelle der Liste.
        [Theory]
        [MemberData(nameof(Gruppen))]
        public void Gruppe_bringt_ihre_Formate_mit_Filter_und_Endung(bool I, bool II, bool III, Formattyp[] gruppe, string endungen, Formattyp[] hinten, string endungenHinten)
        {
            List<Formattyp> liste = formate(I, II, III, out string[] filter);

            Assert.Equal(gruppe.Concat(new[] { Formattyp.VisiStep, Formattyp.VisiIges, Formattyp.VisiSat, Formattyp.MessProjektExport }).Concat(hinten), liste);
            // Trim removes the leading space that appears when the group part is empty.
            Assert.Equal((endungen + " .stp .igs .sat .nmp" + endungenHinten).Trim(), string.Join(" ", liste.Select(f => f.GetExtension())));
            // Two split entries per format means no extra filter entries. Pair i, rebuilt with its
            // pipes, must equal the filter string of format i.
            Assert.Equal(2 * liste.Count, filter.Length);
            for (int i = 0; i < liste.Count; i++)
                Assert.Equal(liste[i].GetFilterString(), filter[2 * i] + "|" + filter[2 * i + 1] + "|");
        }

        // 008 schreibt Formate unter eigenen Namen und nimmt Formate über ihre Nummer aus der Liste
        [Fact]
        public void Schreibweisen_aus_008_sind_dieselben_Formate()
        {
            Assert.Equal(Formattyp.HeidenHain530, Formattyp.Heidenhain530);
            Assert.Equal(Formattyp.RoedersNCTyp2, Formattyp.RoedersNC2);
            Assert.Equal(Formattyp.AndronicEDM, Formattyp.AndronicThoma_EDM);
            Assert.Equal(Formattyp.Zimmer_Welrelin, Formattyp.ZK_Messsystem_HÖndok_Testbetrieb);
            Assert.Equal(Formattyp.MessProjektExport, Formattyp.Messzyklus);
            Assert.Equal(".nmp", FormatFilter.GetExtension(Formattyp.Messzyklus));
            // Number 110 resolves to the Heidenhain extension held in globalConfigHeidenhain, so
            // this follows that setting rather than a fixed text.
            Assert.Equal(globalConfigHeidenhain.DateiendungHeidenhain, FormatFilter.getExtensionStringByInt(110));
            Assert.Equal("Calypso Zeiss 2019 (*.xml)|*.xml|", FormatFilter.getFilterStringByInt(302));
        }

        [Fact]
        public void Unbekannte_Nummer_und_Format_ohne_Filter_werden_abgewiesen()
        {
            // 999 is no known format number and both lookups throw ArgumentException;
            // V5MessProjekt has no filter string at all.
            Assert.Throws<ArgumentException>(() => FormatFilter.getExtensionStringByInt(999));
            Assert.Throws<ArgumentException>(() => FormatFilter.getFilterStringByInt(999));
            Assert.Throws<ArgumentException>(() => Formattyp.V5MessProjekt.GetFilterString());
        }
    }
}
