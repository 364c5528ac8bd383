/*
 * Opens one shared docked main window on a menu command, restoring it from minimized and reusing
 * it until it is closed. The resource assembly is loaded once per Exec instance before the window
 * is made.
 */
using System;
using System.IO;
using System.Windows.Interop;
using System.Windows;
using MainApplication;

namespace AppStarterDll_ProzessManager
{
	public class Exec 
	{
        private static VisiDockedMainWindow v_visiDockedMainWindow;
        /// <summary>
        /// Per instance, so a new Exec loads the assembly again.
        /// </summary>
        private bool m_assemblyLoaded = false;
		
		public Int16 vcExtStartUp(ref string Directory, string ExtensionName)
		{
			return 1;
		}

        [System.LoaderOptimization(System.LoaderOptimization.SingleDomain), System.STAThreadAttribute]
		public Int16 vcExtMenuExec(ref int MenuID)
		{
				if(!m_assemblyLoaded)
				{
					System.AppDomain.CurrentDomain.Load("WPFGlobalResources");
					m_assemblyLoaded = true;
				}

                // A closed window is replaced by a new one; an open window is reused.
                if (v_visiDockedMainWindow == null || v_visiDockedMainWindow._isClosed)
                {
                    v_visiDockedMainWindow = new VisiDockedMainWindow();
                }

                // Show does not undo minimizing, so the state is reset first.
                if(v_visiDockedMainWindow.WindowState == WindowState.Minimized)
                {
                    v_visiDockedMainWindow.WindowState = WindowState.Normal;
                }
                v_visiDockedMainWindow.Show();
                v_visiDockedMainWindow.BringIntoView();
			return 1;
		}
	}
}
