using System.Runtime.InteropServices;
using System;

#region Hilfsmethoden

namespace ZENLELIN.Utility
{
    /// <summary>
    /// Zeigt eine MessageBox über user32.dll an; MB_TOPMOST hält sie im Vordergrund.
    /// </summary>
    public static class TopMostMessageBox
    {
        [DllImport("user32.dll", EntryPoint = "MessageBox")]
        public static extern int MessageBox(int hWnd, String text, String caption, uint type);
        public const uint MB_TOPMOST = 0x00040000;
    }
}
#endregion  // Hilfsmethoden
