namespace aaup_gui.Properties
{
    /// <summary>
    /// The application's settings; appName is the caption of its message boxes.
    /// </summary>
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default
        {
            get
            {
                return defaultInstance;
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("America\'s Army Utility Package")]
        public string appName
        {
            get
            {
                return ((string)(this["appName"]));
            }
        }
    }
}
