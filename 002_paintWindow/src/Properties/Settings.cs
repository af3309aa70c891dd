using System;
using System.Configuration;

namespace paintWindow.Properties
{
    /// <summary>
    /// The user's licence state. The defaults are an unactivated trial with no days left and no
    /// key, so they pass no licence check.
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        // Mono writes an empty value for every setting not assigned since the start, which reads
        // back as "" or DateTime.MinValue; assigning each value to itself makes Save write it.
        public override void Save()
        {
            foreach (SettingsPropertyValue value in PropertyValues)
                value.PropertyValue = value.PropertyValue;
            base.Save();
        }

        [UserScopedSetting, DefaultSettingValue("0")]
        public int ActDaysRemaining
        {
            get { return (int)this["ActDaysRemaining"]; }
            set { this["ActDaysRemaining"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("Trial")]
        public string ActVersionType
        {
            get { return (string)this["ActVersionType"]; }
            set { this["ActVersionType"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("1")]
        public int ActVersionPoint
        {
            get { return (int)this["ActVersionPoint"]; }
            set { this["ActVersionPoint"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("2000-01-01")]
        public DateTime ActExpiryDate
        {
            get { return (DateTime)this["ActExpiryDate"]; }
            set { this["ActExpiryDate"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("2000-01-01")]
        public DateTime ActActivationDate
        {
            get { return (DateTime)this["ActActivationDate"]; }
            set { this["ActActivationDate"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("")]
        public string ActProductKey
        {
            get { return (string)this["ActProductKey"]; }
            set { this["ActProductKey"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("True")]
        public bool IsFirstRun
        {
            get { return (bool)this["IsFirstRun"]; }
            set { this["IsFirstRun"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool AntAllowFullHistory
        {
            get { return (bool)this["AntAllowFullHistory"]; }
            set { this["AntAllowFullHistory"] = value; }
        }
    }
}
