namespace ZENLELIN.BaseGeo
{
    /// <summary>
    /// Eine einfache 3x3 Matrize. 
    /// </summary>
    public class Matrix3
    {
        private double[,] values = new double[3, 3];

        /// <summary>
        /// Erstellt ein Matrix3 Objekt als Identitätsmatrix.
        /// </summary>
        public Matrix3()
        {
            AllesNullen();
            SetIdentity();
        }



        /// <summary>
        /// Alles auf Null setzen
        /// </summary>
        private void AllesNullen()
        {
            for (int i = 0; i < 3; i++)
            {
                for (int j = 0; j < 3; j++)
                {
                    values[i, j] = 0;
                }
            }
        }

        /// <summary>
        /// Macht die Matrize zur Identitätsmatrix(1zeilen). Erst ALLES auf Nullen und dann Diagonale Eins
        /// </summary>
        public void SetIdentity()
        {
            AllesNullen();
            //Doppelzugriff auf Diagonale...
            values[0, 0] = 1;
            values[1, 1] = 1;
            values[2, 2] = 1;
        }

    }
}
