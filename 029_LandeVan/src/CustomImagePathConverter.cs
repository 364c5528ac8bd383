/*
 * Maps a bound data-model object to one of a fixed set of images that are loaded once and shared.
 * Convert tests the value's type in a set order and returns the matching array entry: a project, a
 * tool (measuring or not), an operation (with or without radius correction), a workplane, a
 * machine, or a string containing "Steuerung". Any other value, null included, yields an empty
 * string instead of an image. Conversion runs one way only; ConvertBack returns an empty string.
 */
using System;
using System.Linq;
using System.Windows.Data;
using System.Windows.Media.Imaging;
using LandeVan.Modell;

namespace LandeVan
{
    public sealed class CustomImagePathConverter : IValueConverter
    {
        /// <summary>
        /// Pack URI prefix, so every image must be compiled as a resource of the LandeVan assembly
        /// under IMG.
        /// </summary>
        private static string localFolder = "pack://application:,,,/LandeVan;component/IMG/";
        /// <summary>
        /// Built once when the class is first used and shared by all converter instances. Convert
        /// picks entries by the index written beside each line, so inserting or removing an entry
        /// shifts every later index and changes the images shown.
        /// </summary>
        private static BitmapImage[] ImageList = {  new BitmapImage(new Uri(localFolder + "dbrw_ToolHolder.bmp")),        // 0
                                                    new BitmapImage(new Uri(localFolder + "dbrw_Used.bmp")),             // 1
                                                    new BitmapImage(new Uri(localFolder + "gear2-icon16.png")),          // 2
                                                    new BitmapImage(new Uri(localFolder + "gear2-icon24.png")),          // 3
                                                    new BitmapImage(new Uri(localFolder + "gear-icon.png")),             // 4
                                                    new BitmapImage(new Uri(localFolder + "gear-icon24.png")),           // 5
                                                    new BitmapImage(new Uri(localFolder + "TV_Def_Icon.bmp")),           // 6
                                                    new BitmapImage(new Uri(localFolder + "TV_Def_Icon_red.bmp")),       // 7
                                                    new BitmapImage(new Uri(localFolder + "TV_Def_Icon_green.bmp")),     // 8
                                                    new BitmapImage(new Uri(localFolder + "dbrw_ToolHolder_w_MasureTool.bmp")),     // 9
                                                    new BitmapImage(new Uri(localFolder + "dbrw_ToolHolder_w_Tool.bmp")),// 10
                                                    new BitmapImage(new Uri(localFolder + "OriginFirstSolution2.bmp")),// 11
                                                    new BitmapImage(new Uri(localFolder + "ma.bmp")),                   // 12
                                                    };

        /// <summary>
        /// Branch order matters: the first type test that matches decides the image, and nothing
        /// after it is checked.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value is Projekt)
            {
                return ImageList[4];
            }
            else if (value is Werkzeug)
            {
                // The measuring-tool subtype is tested inside the tool branch, so a MessWerkzeug
                // gets entry 9 while every other Werkzeug gets entry 10.
                if ((value as Werkzeug) is MessWerkzeug)
                {
                    return ImageList[9];
                }
                return ImageList[10];
            }            
            else if (value is Operation )
            {
                // Radius correction selects entry 8; an operation without it falls back to entry
                // 1.
                if ((value as Operation).hatRadiusKorrektur)
                {
                    return ImageList[8];
                }
                else
                {
                    return ImageList[1];
                }
            }
            else if (value is WorkPlaneKomponente)
            {
                return ImageList[11];
            }
            else if (value is Machine)
            {
                return ImageList[12];
            }
            else if ((value is string) && (value as string).Contains("Steuerung"))
            {
                // A plain string shares the machine image when it contains "Steuerung"; other
                // strings fall through to the empty result.
                return ImageList[12];
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Nothing converts an image back to a model object, so any value passed back becomes an
        /// empty string.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return "";
        }
    }
}
