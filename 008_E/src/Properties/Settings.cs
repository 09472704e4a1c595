/*
 * Holds the program's configuration in the base settings store, keyed by property name: one
 * application-scoped web service address and three user-scoped values, all reached through the
 * shared Default instance. Setters change values in memory; they persist only when Save on the
 * base class is called.
 */
namespace E筋模板.Properties
{
    // Application settings. The web service URL points at this machine, where nothing answers;
    // the user name and password are stored compressed; Count is the run counter UpNews sends.
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// Synchronized wraps the single instance so that threads sharing Default are serialized.
        /// </summary>
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1/EJService.asmx")]
        public string E筋模板_serv_EJService
        {
            // Application scope gives this property no setter; change it in the configuration
            // file.
            get { return ((string)(this["E筋模板_serv_EJService"])); }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string UserName
        {
            // The empty default yields an empty string, not null, before anything is saved.
            get { return ((string)(this["UserName"])); }
            set { this["UserName"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string PassWord
        {
            get { return ((string)(this["PassWord"])); }
            set { this["PassWord"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int Count
        {
            // The cast unboxes, so the stored value must be an int; the default "0" reads as 0.
            get { return ((int)(this["Count"])); }
            set { this["Count"] = value; }
        }
    }
}
