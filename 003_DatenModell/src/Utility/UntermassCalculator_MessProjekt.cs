using ZENLELIN.Utility.Datenmodell_VISI;
namespace DatenModell.Utility
{
    public static class UntermassCalculator_MessProjekt
    {
        /// <summary>
        /// Berechnet anhand der Flächenpunkte des angegebenen Messprojektes die Flächenpunkte mit einem Untermaß
        /// </summary>
        /// <param name="projektAufNullMaß">das Projekt, das Nullmaßis aufgenommen wurde. Die Flächenpunkte müssen also im Mikrometer Bereich genau sein</param>
        /// <param name="Untermaß">das gewünschte Untermaß</param>
        /// <returns>ein neues Projekt mit den Flächenpunkten angepasst an das Untermaß und sonst mit allen Einstellungen und Tastern vom eingegebenen Projekt</returns>
        public static MessProjekt passeUntermassAn(MessProjekt projektAufNullMaß, double Untermaß)
        {
            MessProjekt projektMitUnterMass = new MessProjekt(Untermaß);
            projektMitUnterMass.CurrentTaster = projektAufNullMaß.CurrentTaster;
            projektMitUnterMass.Elektrodenbody = projektAufNullMaß.Elektrodenbody;
            projektMitUnterMass.Nullpunktname = projektAufNullMaß.Nullpunktname;
            foreach (MesspunktVisi item in projektAufNullMaß.MesspunktListe)
            {
                VISICAD.VISIVector NormVector = item.NormVector_Abs;
                VISICAD.VISIPoint FlächenPunkt = item.Flächenpunkt;
                FlächenPunkt.X += NormVector.CX * Untermaß * -1;
                FlächenPunkt.Y += NormVector.CY * Untermaß * -1;
                FlächenPunkt.Z += NormVector.CZ * Untermaß * -1;
                MesspunktVisi newMP = item.CloneThis();
                newMP.Flächenpunkt = FlächenPunkt;
                projektMitUnterMass.addMesspunkt(newMP);
            }
            return projektMitUnterMass;
        }
    }
}
