using System.Configuration;
using Authentic.Real.Services;

namespace AuthenticRealServices.Tests
{
    // Mono's settings provider reads applicationSettings from the entry assembly's .config, and the
    // test runner's AppDomain has no entry assembly (it falls back to System.dll's): the values of this
    // test host's App.config are handed here to the settings classes, as a program's config is read.
    static class ConfigHote
    {
        static ConfigHote()
        {
            foreach (string classe in new[] { "Authentic.Real.Services.Settings", "Authentic.Real.Services.Properties.Settings" })
            {
                var section = (ClientSettingsSection)ConfigurationManager.GetSection("applicationSettings/" + classe);
                var reglages = (ApplicationSettingsBase)typeof(TeleacteService).Assembly.GetType(classe).GetProperty("Default").GetValue(null);
                foreach (SettingElement reglage in section.Settings)
                    reglages[reglage.Name] = reglage.Value.ValueXml.InnerText;
            }
        }

        internal static void Charger() { }
    }
}
