using DatenModell;

namespace PresetMessen
{
    public partial class PresetMesspunktCreator
    {
        private MessProjekt myMessP;
        private Werkstück myWerkstück;

        /// <summary>
        /// Messpunkt mit seinem Winkel um die Mitte, nach dem die Punkte entgegen dem Uhrzeigersinn sortiert werden
        /// </summary>
        private class MessPunktMitWinkel
        {
            public MesspunktVisi MP;
            public double angleToMiddle;

            public MessPunktMitWinkel(MesspunktVisi mp, double angle)
            {
                MP = mp;
                angleToMiddle = angle;
            }
        }
    }
}
