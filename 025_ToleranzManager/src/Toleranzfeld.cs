using System;

namespace ToleranzManager
{
    /// <summary>
    /// Ein benanntes Toleranzfeld (Min/Max in mm) eines Messpunkts
    /// </summary>
    [Serializable]
    public class Toleranzfeld
    {
        public String ToleranzPrefix { get; set; } = "Standard";
        public double ToleranzMin { get; set; } = -0.01;
        public double ToleranzMax { get; set; } = 0.01;

        public bool MaxMin_Ungültig
        {
            get { return ToleranzMin >= ToleranzMax; }
        }

        public Toleranzfeld CloneThis()
        {
            return (Toleranzfeld)MemberwiseClone();
        }

        public override string ToString()
        {
            return ToleranzPrefix + " (" + ToleranzMin + " / " + ToleranzMax + ")";
        }
    }
}
