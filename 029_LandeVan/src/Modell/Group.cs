using System.Collections.Generic;

namespace LandeVan.Modell
{
    /// <summary>
    /// Gruppe aus dem eingelesenen NC-Programm (Zeile mit GROUP und Gruppenname) mit ihren Zeilen
    /// </summary>
    class Group : INCKomponent
    {
        public string GruppenName;
        private List<string> Codezeile = new List<string>();

        public Group(string name)
        {
            GruppenName = name;
        }

        public void AddZeile(string dieZeile)
        {
            Codezeile.Add(dieZeile);
        }

        public string[] AlleZeilen()
        {
            return Codezeile.ToArray();
        }
    }
}
