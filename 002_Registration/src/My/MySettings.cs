/*
 * Holds the library's single settings object, made thread-safe by
 * ApplicationSettingsBase.Synchronized and also reached through MySettingsProperty.Settings; it
 * defines no settings.
 */
using System.Configuration;

namespace Registration.My
{
    // The library's own settings; none are defined yet.
    internal sealed class MySettings : ApplicationSettingsBase
    {
        public static readonly MySettings Default = (MySettings)Synchronized(new MySettings());
    }

    internal static class MySettingsProperty
    {
        public static MySettings Settings
        {
            get { return MySettings.Default; }
        }
    }
}
