namespace LandeVan.Modell
{
    /// <summary>
    /// Die Maschine des Projektes: Steuerung und ob sie mehrachsig (eingeschwenkte Arbeitsebenen) ist.
    /// Die Einstellung gilt für alle Instanzen, so dass "new Machine()" die aktuelle Maschine gibt.
    /// </summary>
    class Machine
    {
        private static PPS steuerung = PPS.Heidenhain;
        private static bool multiAxis = false;

        public PPS CurrentControl { get { return steuerung; } }

        public bool IstMultiaxis { get { return multiAxis; } }

        public void ChangeControl(PPS neueSteuerung)
        {
            steuerung = neueSteuerung;
        }

        public void SetMultiAxis(bool state)
        {
            multiAxis = state;
        }

        public override string ToString()
        {
            return "Steuerung: " + steuerung + (multiAxis ? " (5-Achs)" : " (3-Achs)");
        }
    }
}
