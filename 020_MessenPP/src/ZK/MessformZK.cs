using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace MessenPP.ZK
{
    /// <summary>
    /// Eingabedialog für den Zimmer_Welrelin-Preset-Export: zeigt und ändert die Werte in ZKDaten.
    /// </summary>
    public class MessformZK : Form
    {
        private readonly TableLayoutPanel tabelle = new TableLayoutPanel() { ColumnCount = 2, Dock = DockStyle.Fill, AutoSize = true };

        private readonly TextBox tB_Name;
        private readonly TextBox tB_CADFile;
        private readonly TextBox tB_Material;
        private readonly TextBox tB_EdgeDistance;
        private readonly ComboBox coB_TasterTip;
        private readonly ComboBox coB_MeasureProg;
        private readonly NumericUpDown[] nUD_Anzahl;
        private readonly ComboBox[] coB_Untermass;

        public MessformZK()
        {
            Text = "Zimmer_Welrelin Preset";
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            StartPosition = FormStartPosition.CenterScreen;

            tB_Name = neueZeile("Name", new TextBox() { Text = ZKDaten.Name });
            tB_CADFile = neueZeile("CAD-Datei", new TextBox() { Text = ZKDaten.CadFilePfad, ReadOnly = true });
            tB_Material = neueZeile("Material", new TextBox() { Text = ZKDaten.gewähltesMaterial });
            coB_TasterTip = neueZeile("Taster-Tip", auswahl(ZKDaten.TasterTipListe, ZKDaten.gewählteTasterTip));
            coB_MeasureProg = neueZeile("Messprogramm", auswahl(ZKDaten.MeasureProgListe, ZKDaten.gewählteMeasureProg));
            tB_EdgeDistance = neueZeile("Kantenabstand", new TextBox() { Text = ZKDaten.EdgeDistance });

            string[] stufen = { "Schruppen", "Vorschlichten", "Schlichten", "Polieren" };
            int[] anzahl = { ZKDaten.AnzahlSchrupp, ZKDaten.AnzahlVorschlicht, ZKDaten.AnzahlSchlicht, ZKDaten.AnzahlPolier };
            string[] untermass = { ZKDaten.UntermassSchrupp, ZKDaten.UntermassVorschlicht, ZKDaten.UntermassSchlicht, ZKDaten.UntermassPolier };
            nUD_Anzahl = new NumericUpDown[4];
            coB_Untermass = new ComboBox[4];
            for (int i = 0; i < 4; i++)
            {
                nUD_Anzahl[i] = neueZeile("Anzahl " + stufen[i], new NumericUpDown() { Maximum = 99, Value = anzahl[i] });
                coB_Untermass[i] = neueZeile("Untermaß " + stufen[i], auswahl(ZKDaten.UntermassListe, untermass[i]));
            }

            Button btn_OK = new Button() { Text = "OK", DialogResult = DialogResult.OK };
            Button btn_Cancel = new Button() { Text = "Abbrechen", DialogResult = DialogResult.Cancel };
            btn_OK.Click += btn_OK_Click;
            btn_Cancel.Click += (s, e) => ZKDaten.prüfeEingabe = false;
            tabelle.Controls.Add(btn_OK);
            tabelle.Controls.Add(btn_Cancel);
            AcceptButton = btn_OK;
            CancelButton = btn_Cancel;
            Controls.Add(tabelle);
        }

        private T neueZeile<T>(string beschriftung, T control) where T : Control
        {
            control.Width = 250;
            tabelle.Controls.Add(new Label() { Text = beschriftung, AutoSize = true, Anchor = AnchorStyles.Left });
            tabelle.Controls.Add(control);
            return control;
        }

        private static ComboBox auswahl(List<string> liste, string gewählt)
        {
            ComboBox coB = new ComboBox();
            coB.Items.AddRange(liste.ToArray());
            coB.Text = string.IsNullOrEmpty(gewählt) && liste.Count > 0 ? liste[0] : gewählt;
            return coB;
        }

        private void btn_OK_Click(object sender, EventArgs e)
        {
            ZKDaten.Name = tB_Name.Text;
            ZKDaten.gewähltesMaterial = tB_Material.Text;
            ZKDaten.gewählteTasterTip = coB_TasterTip.Text;
            ZKDaten.gewählteMeasureProg = coB_MeasureProg.Text;
            ZKDaten.EdgeDistance = tB_EdgeDistance.Text;

            ZKDaten.AnzahlSchrupp = (int)nUD_Anzahl[0].Value;
            ZKDaten.AnzahlVorschlicht = (int)nUD_Anzahl[1].Value;
            ZKDaten.AnzahlSchlicht = (int)nUD_Anzahl[2].Value;
            ZKDaten.AnzahlPolier = (int)nUD_Anzahl[3].Value;

            ZKDaten.UntermassSchrupp = coB_Untermass[0].Text;
            ZKDaten.UntermassVorschlicht = coB_Untermass[1].Text;
            ZKDaten.UntermassSchlicht = coB_Untermass[2].Text;
            ZKDaten.UntermassPolier = coB_Untermass[3].Text;

            ZKDaten.prüfeEingabe = true;
        }
    }
}
