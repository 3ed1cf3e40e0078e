/*
 * Starts the program by running the shared application instance held in MyProject.
 */
namespace SettingsEditor.My {

    internal class MyApplication : global::Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase {

        [global::System.STAThread()]
        internal static void Main(string[] args) {
            MyProject.Application.Run(args);
        }

        protected override void OnCreateMainForm() {
            // The base class creates and shows this form when Run starts.
            this.MainForm = new frmMain();
        }
    }
}
