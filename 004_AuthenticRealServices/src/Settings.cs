/*
 * Gives read-only access to the addresses and file names used to reach Tele@ctes (authenticated
 * and anonymous), the DGFiP reference data and the SPF service. Each property reads its value by
 * name from the host's configuration and falls back on the attribute's default, which points at a
 * local server on port 18080. All reads go through the one shared, synchronized instance returned
 * by Default, which is created when the class is first used.
 */
namespace Authentic.Real.Services {
    
    
    /// <summary>
    /// Paramètres de l'application (adresses des services Planete/Tele@ctes, SPF et référentiels
    /// DGFiP), lus dans la section applicationSettings/Authentic.Real.Services.Settings du fichier
    /// de configuration du programme hôte.
    /// </summary>
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        /// <summary>
        /// Synchronized returns a thread-safe wrapper, so the single instance can be read from any
        /// thread.
        /// </summary>
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        /// <summary>
        /// The setting is application-scoped and has only a getter, so it cannot be changed at run
        /// time, only in the configuration file.
        /// </summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:18080")]
        public string TeleacteRestServeur {
            get {
                return ((string)(this["TeleacteRestServeur"]));
            }
        }
        
        /// <summary>
        /// The server and the path are kept as separate settings. Their defaults show the expected
        /// shapes: a server with no trailing '/' and a path that starts with '/'.
        /// </summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/teleactes/rest")]
        public string TeleacteRestUrl {
            get {
                return ((string)(this["TeleacteRestUrl"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:18080")]
        public string TeleacteRestAnonymeServeur {
            get {
                return ((string)(this["TeleacteRestAnonymeServeur"]));
            }
        }
        
        /// <summary>
        /// The anonymous service has its own server and path settings, so it can run on a different
        /// host from the authenticated one.
        /// </summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/teleactes/anonyme")]
        public string TeleacteAnonymeRestUrl {
            get {
                return ((string)(this["TeleacteAnonymeRestUrl"]));
            }
        }
        
        /// <summary>
        /// Unlike the server settings, this base address ends in '/', and the two file-name
        /// settings below are bare names such as communes.xml.
        /// </summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:18080/referentiel/dgfip/")]
        public string TeleacteReferentielDGFIP {
            get {
                return ((string)(this["TeleacteReferentielDGFIP"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("communes.xml")]
        public string FichierCommuneDGFIP {
            get {
                return ((string)(this["FichierCommuneDGFIP"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("spf.xml")]
        public string FichierSpfDGFIP {
            get {
                return ((string)(this["FichierSpfDGFIP"]));
            }
        }
        
        /// <summary>
        /// This default has no trailing '/', unlike the two reference addresses.
        /// </summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:18080/spf")]
        public string UrlSpfDgfip {
            get {
                return ((string)(this["UrlSpfDgfip"]));
            }
        }
    }
}
