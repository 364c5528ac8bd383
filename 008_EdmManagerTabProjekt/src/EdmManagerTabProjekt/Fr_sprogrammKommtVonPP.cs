/*
 * Declares a callback type that takes an array of file paths and returns a bool.
 */
using System;

namespace EdmManagerTabProjekt
{
    public delegate bool FräsprogrammKommtVonPP(String[] files);
}
