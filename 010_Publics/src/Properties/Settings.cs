/*
 * Supplies one read-only, application-scoped web service URL through a single shared settings
 * object, which reads the value from configuration by key and falls back to the declared default
 * when none is configured.
 */
namespace Publics.Properties
{
    // Application settings. The web service URL points at this machine, where nothing answers.
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// Synchronized wraps the instance, so concurrent callers of Default share one locked
        /// object.
        /// </summary>
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1/EJService.asmx")]
        public string Publics_FW1_EJService
        {
            // The key string must equal the property name, or the lookup fails.
            get { return ((string)(this["Publics_FW1_EJService"])); }
        }
    }
}
