/*
 * Exposes one read-only application setting, the SAFER reference address, through a single shared
 * instance read as Settings.Default.UrlReferentielSafer. The value comes from the host's
 * configuration, or from the attribute's default when the configuration has no entry.
 */
namespace Authentic.Real.Services.Properties {
    
    
    /// <summary>
    /// Paramètres du projet (adresse du référentiel SAFER, terminée par "/"), lus dans la section
    /// applicationSettings/Authentic.Real.Services.Properties.Settings du fichier de configuration
    /// du programme hôte.
    /// </summary>
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        /// <summary>
        /// Synchronized wraps the instance so it can be read from several threads at once.
        /// </summary>
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:18080/referentiel/safer/")]
        public string UrlReferentielSafer {
            get {
                // The key must match the property name, since settings are looked up by that name.
                return ((string)(this["UrlReferentielSafer"]));
            }
        }
    }
}
