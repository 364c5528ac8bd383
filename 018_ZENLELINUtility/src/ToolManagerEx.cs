namespace ZENLELIN.Utility.ToolManagerEx
{
    /// <summary>
    /// Flags für TopMostMessageBox.MessageBox (Win32 MessageBox)
    /// </summary>
    public enum MsgBoxButtons : uint { Warnung = 0x30 }
}
