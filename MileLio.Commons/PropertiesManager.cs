using System.Configuration;

namespace MileLio.Commons
{
    /// <summary>
    /// The application's settings, from the appSettings of its configuration file.
    /// </summary>
    public static class PropertiesManager
    {
        /// <summary>
        /// The setting's value, or null when the application does not set it.
        /// </summary>
        public static string GetStaticApplicationProperty(string name)
        {
            return ConfigurationManager.AppSettings[name];
        }
    }
}
