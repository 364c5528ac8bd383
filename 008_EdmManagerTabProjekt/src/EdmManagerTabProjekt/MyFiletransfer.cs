/*
 * Declares three event delegate types. Two pass a Datei with either a DragDropEffects or a
 * Boolean. The drop handler gets a file name and the current effect by ref, so a handler can
 * change it.
 */
using System;
using System.Windows;
using Datenmodell_EdmManager;

namespace EdmManagerTabProjekt
{
    public delegate void MyFileWasDraggedHandler(object sender, Datei meineDatei, DragDropEffects effekt);

    public delegate void MyDateiLöschenHander(object sender, Datei meineDatei, Boolean dateiLöschen);

    public delegate void MyFileHasDroppedHandler(object sender, string fileName, ref DragDropEffects current);
}
