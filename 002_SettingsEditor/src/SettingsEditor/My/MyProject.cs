/*
 * Static accessors hand out one MyApplication, created once on first use of MyProject, and the
 * settings object MySettings.Default.
 */
namespace SettingsEditor.My {

    internal static class MyProject {

        private static readonly MyApplication m_app = new MyApplication();

        internal static MyApplication Application {
            get {
                return m_app;
            }
        }
    }

    internal static class MySettingsProperty {

        internal static MySettings Settings {
            get {
                return MySettings.Default;
            }
        }
    }
}
