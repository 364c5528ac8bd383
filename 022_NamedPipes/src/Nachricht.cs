using System.Collections.Generic;

namespace NamedPipes
{
    /// <summary>
    /// Klasse Nachricht
    /// Zerlegt den in der Pipe empfangenen String.
    /// </summary>
    public class Nachricht
    {
        /// <summary>
        /// Nachricht die empfangen wurde
        /// </summary>
        public string message { get; private set; }
        /// <summary>
        /// Der Code mit dem die Nachricht beginnt.
        /// </summary>
        public string Code { get; private set; }

        /// <summary>
        /// true wenn das erste Wort in der Nachricht bestimmt werden konnte.
        /// </summary>
        public bool IsValid { get; private set; }

        /// <summary>
        /// Komponenten die der Nachricht folgten.
        /// </summary>
        public string[] Komponenten { get { return components.ToArray(); } }

        /// <summary>
        /// Die Komponenten die der Nachricht folgten.
        /// </summary>
        private List<string> components;

        /// <summary>
        /// Konstante für eine fehlerhafte Nachricht.
        /// </summary>
        public static string FAILED { get { return "FAILED"; } }
        /// <summary>
        /// Konstane für ein OK
        /// </summary>
        public static string OK { get { return "Ok"; } }
        /// <summary>
        /// Konstante für die Nachricht mit der sich ein client abmeldet.
        /// </summary>
        public static string DISCONNECT { get { return "DISCONNECT"; } }

        /// <summary>
        /// Konstruktor der Klasse Nachricht
        /// Ich versuche die Nachricht zu zerlegen.
        /// </summary>
        /// <param name="dieNachricht"></param>
        public Nachricht(string dieNachricht)
        {
            components = new List<string>();
            message = dieNachricht;
            List<string> Nachrichten = splitString(dieNachricht);
            if (Nachrichten.Count<1)
            {
                IsValid = false;
                return;
            }
            else
            {
                IsValid = true;
                Code = Nachrichten[0];
                for (int counter = 1; counter < Nachrichten.Count; counter++)
                {
                    components.Add(AnführungszeichenEntfernen(Nachrichten[counter]));
                }
            }
        }

        /// <summary>
        /// Trennt die Nachricht so auf, dass auch Komponenten mit Leerzeichen in Anführungszeichen erkannt werden.
        /// </summary>
        /// <param name="message">Nachricht</param>
        /// <returns>Liste der Komponenten.</returns>
        private List<string> splitString(string message)
        {
            List<string> result = new List<string>();
            string tempString = "";
            bool anführungszeichenGeöffnet = false;
            for (int counter = 0; counter < message.Length; counter++)
            {
                char zeichen = message[counter];
                if (zeichen == ' ' && !anführungszeichenGeöffnet)
                {
                    result.Add(tempString);
                    tempString = "";
                    continue;
                }
                else
                {
                    tempString += zeichen;
                    if (zeichen == '"')
                    {
                        anführungszeichenGeöffnet = swapBool(anführungszeichenGeöffnet);
                    }
                }

            }
            result.Add(tempString);

            return result;
        }
        /// <summary>
        /// Methode um den wert eines Bools umzuschreiben
        /// </summary>
        /// <param name="booleanToSwap"></param>
        /// <returns>den umgeschriebenen Bool</returns>
        private bool swapBool(bool booleanToSwap)
        {
            if (booleanToSwap)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Methode um die Anführungnszeichen von einem String zu entfernen.
        /// </summary>
        /// <param name="TextInAnfürhungszeichen"></param>
        /// <returns>String ohne anführungszeichen</returns>
        private string AnführungszeichenEntfernen(string TextInAnfürhungszeichen)
        {
            string tempString = TextInAnfürhungszeichen;
            if (tempString.StartsWith("\"")) { tempString = tempString.Substring(1); }
            if (tempString.EndsWith("\"")) { tempString = tempString.Substring(0, tempString.Length - 1); }
            return tempString;
        }
    }
}
