/*
 * Two entry points each return 1: a startup call that does nothing else, and a menu handler that
 * loads the WPFGlobalResources assembly once per Exec instance, then shows one
 * VisiDockedMainWindow shared through a static field, restored from minimized.
 */
using System.Windows;
using MainApplication;
using System;

namespace AppStarterDll_Prozessmanager
{

    public class Exec
    {
        #region Fields
        /// <summary>
        /// Static, so every Exec instance reuses the same window until its _isClosed flag is set.
        /// </summary>
        private static VisiDockedMainWindow myWindow;

        #endregion

        #region Methods

        public Int16 vcExtStartUp(ref string Directory,string ExtensionName)
        {
            return 1;
        }


        private bool _assemblyLoaded;

        [System.LoaderOptimization(System.LoaderOptimization.SingleDomain)]
        [STAThread]
        public Int16 vcExtMenuExec(ref int MenuID)
        {
            if (!_assemblyLoaded)
            {
                AppDomain.CurrentDomain.Load("WPFGlobalResources");
                _assemblyLoaded = true;
            }

            if (myWindow == null || myWindow._isClosed)
            {
                myWindow = new VisiDockedMainWindow();
            }
            if (myWindow.WindowState == WindowState.Minimized)
            {
                myWindow.WindowState = WindowState.Normal;
            }
            myWindow.Show();
            myWindow.BringIntoView();
            
            return 1;
        }
        #endregion
    }
}
