/*
 * Standalone entry point that loads WPFGlobalResources, builds a VisiDockedMainWindow and shows it
 * modally, restored from minimized; if construction throws, the exception is swallowed and the
 * program returns without showing anything.
 */
using System;
using System.Windows;
using System.Reflection;
using MainApplication;

namespace AppStarterDll_Prozessmanager
{
    public class Program
    {
        [STAThread]
        private static void Main(string[] args)
        {
            Assembly.Load("WPFGlobalResources");
            VisiDockedMainWindow myWindow = null;
            try
            {
                myWindow = new VisiDockedMainWindow();
            }
            catch (Exception ex)
            {
                string msg = ex.Message;
            }
            if (myWindow == null)
            {
                return;
            }
            if (myWindow.WindowState == WindowState.Minimized)
            {
                myWindow.WindowState = WindowState.Normal;
            }
            // ShowDialog blocks until the window closes.
            myWindow.ShowDialog();
        }
    }
}
