using System.Configuration;

namespace GalmeTor.Core.Properties
{
    /// <summary>
    /// Connection settings of the two installation databases; SettingsHelper writes them and the
    /// DAL reads them by name.
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [UserScopedSetting, DefaultSettingValue("")]
        public string DbFix_ConnString { get => (string)this["DbFix_ConnString"]; set => this["DbFix_ConnString"] = value; }

        [UserScopedSetting, DefaultSettingValue("")]
        public string DbCom_ConnString { get => (string)this["DbCom_ConnString"]; set => this["DbCom_ConnString"] = value; }

        [UserScopedSetting, DefaultSettingValue("System.Data.OleDb")]
        public string ProviderType { get => (string)this["ProviderType"]; set => this["ProviderType"] = value; }
    }
}
