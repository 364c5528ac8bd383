using System.Configuration;

namespace LandeVan
{
    /// <summary>
    /// Benutzereinstellungen des AlroRia-Tabs (user.config); Reload() holt beim Start des Tabs den gespeicherten Stand.
    /// </summary>
    internal sealed class alroRiaSettings : ApplicationSettingsBase
    {
        private static readonly alroRiaSettings defaultInstance = (alroRiaSettings)Synchronized(new alroRiaSettings());

        public static alroRiaSettings Default
        {
            get { return defaultInstance; }
        }
    }
}
