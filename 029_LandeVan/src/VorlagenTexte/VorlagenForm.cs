using System;
using System.Drawing;
using System.Windows.Forms;
using LandeVan.Modell;

namespace LandeVan.VorlagenTexte
{
    /// <summary>
    /// Editor der Vorlagen einer Steuerung: Vorlagenart wählen, Text ändern, speichern (in die Vorlagen-Datei)
    /// </summary>
    public class VorlagenForm : Form
    {
        private readonly PPS steuerung;
        private readonly ComboBox CB_VorlagenArt = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Top };
        private readonly TextBox TB_Vorlage = new TextBox
        {
            Multiline = true, ScrollBars = ScrollBars.Both, WordWrap = false, AcceptsReturn = true, AcceptsTab = true,
            Dock = DockStyle.Fill, Font = new Font("Consolas", 10)
        };

        public VorlagenForm(PPS steuerung)
        {
            this.steuerung = steuerung;
            Text = "Vorlagen " + steuerung;
            Size = new Size(700, 500);
            StartPosition = FormStartPosition.CenterScreen;

            foreach (VorlagenArt art in Enum.GetValues(typeof(VorlagenArt)))
                CB_VorlagenArt.Items.Add(art);
            CB_VorlagenArt.SelectedIndexChanged += (s, e) => zeigeVorlage();

            var btn_Speichern = new Button { Text = "Speichern", Dock = DockStyle.Right };
            btn_Speichern.Click += (s, e) =>
            {
                VorlagenListe.Liste.setText(this.steuerung, (VorlagenArt)CB_VorlagenArt.SelectedItem, TB_Vorlage.Lines);
                VorlagenListe.Liste.speichern();
            };
            var btn_Schliessen = new Button { Text = "Schließen", Dock = DockStyle.Right, DialogResult = DialogResult.Cancel };
            var knöpfe = new Panel { Dock = DockStyle.Bottom, Height = 30 };
            knöpfe.Controls.Add(btn_Speichern);
            knöpfe.Controls.Add(btn_Schliessen);
            CancelButton = btn_Schliessen;

            Controls.Add(TB_Vorlage);
            Controls.Add(CB_VorlagenArt);
            Controls.Add(knöpfe);
            CB_VorlagenArt.SelectedIndex = 0;
        }

        private void zeigeVorlage()
        {
            TB_Vorlage.Lines = VorlagenListe.Liste.getText(steuerung, (VorlagenArt)CB_VorlagenArt.SelectedItem);
        }
    }
}
