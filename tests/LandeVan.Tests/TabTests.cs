/*
 * Checks two LandeVan rules. KeyToCharConverter maps WPF keys from the global hook to characters
 * of the German keyboard layout, with and without Shift, and the key sets must match those
 * mappings. A VorlagenListe saved to a copied template file must read back with both the edited
 * and the unedited templates intact.
 */
using System;
using System.IO;
using System.Windows.Input;
using LandeVan.Modell;
using LandeVan.VorlagenTexte;
using ZENLELIN.Utility.WindowsControlExtensions;
using Xunit;

namespace LandeVan.Tests
{
    /// <summary>
    /// Regeln des AlroRia-Tabs, die ohne WPF laufen: Tasten des globalen Hooks als Zeichen, Vorlagen aus dem Vorlagen-Editor
    /// </summary>
    public class TabTests
    {
        [Fact]
        public void GehookteTastenWerdenZuZeichenDerDeutschenTastatur()
        {
            // With Shift, Q gives upper case, 2 a double quote and 0 '=', as on the German layout;
            // NumPad keys ignore Shift.
            Assert.Equal("q", KeyToCharConverter.ConvertWPFKeyToChar(Key.Q, false));
            Assert.Equal("Q", KeyToCharConverter.ConvertWPFKeyToChar(Key.Q, true));
            Assert.Equal("2", KeyToCharConverter.ConvertWPFKeyToChar(Key.D2, false));
            Assert.Equal("\"", KeyToCharConverter.ConvertWPFKeyToChar(Key.D2, true));
            Assert.Equal("=", KeyToCharConverter.ConvertWPFKeyToChar(Key.D0, true));
            Assert.Equal("7", KeyToCharConverter.ConvertWPFKeyToChar(Key.NumPad7, true));
            Assert.Equal("_", KeyToCharConverter.ConvertWPFKeyToChar(Key.OemMinus, true));
            Assert.Equal(",", KeyToCharConverter.ConvertWPFKeyToChar(Key.OemComma, false));
            // Keys without a character, such as F1, map to an empty string.
            Assert.Equal("", KeyToCharConverter.ConvertWPFKeyToChar(Key.F1, false));

            // nur Ziffern sind numerisch; Return/Escape sind Funktionstasten des Hooks, keine Zeichen
            Assert.Contains(Key.NumPad9, KeyToCharConverter.numericCharKeys);
            Assert.DoesNotContain(Key.OemMinus, KeyToCharConverter.numericCharKeys);
            Assert.Contains(Key.Space, KeyToCharConverter.alphaNumericAndNamingCharKeys);
            Assert.DoesNotContain(Key.Return, KeyToCharConverter.alphaNumericAndNamingCharKeys);
            // Every key in the naming set must map to exactly one character without Shift.
            foreach (Key k in KeyToCharConverter.alphaNumericAndNamingCharKeys)
                Assert.Equal(1, KeyToCharConverter.ConvertWPFKeyToChar(k, false).Length);
        }

        [Fact]
        public void GespeicherteVorlageWirdWiederGelesen()
        {
            string datei = Path.Combine(Path.GetTempPath(), "LandeVanVorlagen.txt");
            // The template file is copied to a temp path, overwriting any earlier copy, so saving
            // never changes the file beside the binaries.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Vorlagen.txt"), datei, true);
            var liste = new VorlagenListe(datei);
            string[] toolCallSinumerik = liste.getText(PPS.Sinumerik, VorlagenArt.ToolCall);

            // The trailing empty line is set but not expected back, so the stored template drops
            // it.
            liste.setText(PPS.Heidenhain, VorlagenArt.PGMCall, new[] { " ; externes Programm", " CALL PGM #externesFile", "" });
            liste.speichern();

            var gelesen = new VorlagenListe(datei);
            Assert.Equal(new[] { " ; externes Programm", " CALL PGM #externesFile" }, gelesen.getText(PPS.Heidenhain, VorlagenArt.PGMCall));
            // The Sinumerik ToolCall template, untouched by the edit, must survive the save
            // unchanged and must not be empty.
            Assert.Equal(toolCallSinumerik, gelesen.getText(PPS.Sinumerik, VorlagenArt.ToolCall));
            Assert.NotEmpty(toolCallSinumerik);
        }
    }
}
