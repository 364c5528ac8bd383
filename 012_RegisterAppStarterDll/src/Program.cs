/*
 * Registers the DLL named by the first command-line argument through Registrator.Main.registerDll
 * and shows any failure in a message box.
 */
using Registrator;
using System;
using System.Windows.Forms;

namespace RegisterAppStarterDll {
    class RegisterDLL {
        static void Main(string[] args) {
            try {
                Registrator.Main.registerDll(args[0]);
            } catch (IndexOutOfRangeException) {
                // An empty args makes args[0] throw, so this message asks for the DLL's full path.
                MessageBox.Show("Für die ordentliche Registrierung muss der vollständige Dateiname (mit Pfad) der zu registrierenden *.dll als Befehlszeilenargument übergeben werden.","Fehlerbericht");
            } catch (Exception ex) {
                MessageBox.Show("Bei der Registrierung der Assembly ist ein Fehler aufgetreten:\n" + ex.Message, "Fehlerbericht");
            }
        }
    }
}
