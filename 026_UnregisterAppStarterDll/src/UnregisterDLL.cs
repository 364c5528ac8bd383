/*
 * Asks the user to close any running Visi processes, then passes the first command-line argument
 * to Registrator.Main.unRegisterDll.
 */
namespace UnregisterAppStarterDll
{
    class UnregisterDLL
    {
        static void Main(string[] args)
        {
            promptToCloseVISIBefore();
            // A missing argument or any exception from the call is swallowed, so the program ends
            // without output.
            try
            {
                Registrator.Main.unRegisterDll(args[0]);
            }
            catch { }

        }
        private static void promptToCloseVISIBefore()
        {
            if (CheckIfVISIProcessIsRunning())
            {
                System.Windows.Forms.DialogResult dlgResult = System.Windows.Forms.MessageBox.Show("Visi.exe läuft noch! Bitte zuerst alle Instanzen von VISI schließen, dann OK klicken!", "Hinweis", System.Windows.Forms.MessageBoxButtons.RetryCancel, System.Windows.Forms.MessageBoxIcon.Exclamation);
                // Retry waits two seconds and checks again recursively; Cancel only warns that
                // removal may be incomplete, and unregistering still runs afterwards.
                if (dlgResult == System.Windows.Forms.DialogResult.Retry)
                {
                    System.Threading.Thread.Sleep(2000);
                    promptToCloseVISIBefore();
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show("Deinstallation eventuell nicht komplett. Übrige Dateien können nach dem Schließen von VISI manuell gelöscht werden.", "Hinweis");
                }
            }
        }
        private static bool CheckIfVISIProcessIsRunning()
        {
            // GetProcessesByName matches the name without the .exe extension.
            return System.Diagnostics.Process.GetProcessesByName("Visi").Length != 0;
        }
    }
}
