/*
 * xUnit tests drive frmMain through its real controls against the settings file in the program
 * folder. One test deletes that file, lets a form's load recreate it from the template, edits and
 * adds rows, saves, then checks a second form reads the same rows back, a null coming back as "".
 * Another checks the GUID button.
 */
using System;
using System.Configuration;
using System.Data;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace SettingsEditor.Tests {

    public class FrmMainTests {

        private static T Find<T>(Form form, string name) where T : Control {
            // Searches nested controls and takes the first match; a missing name throws.
            return (T)form.Controls.Find(name, true)[0];
        }

        // Clicks the button; the message box it shows (under Mono a Form holding its text in msgbox_text)
        // is read and closed by a timer that ticks inside the box's own loop.
        private static string ClickAndCloseMessage(Form form, string button) {
            string shown = null;
            using (var timer = new Timer { Interval = 200 }) {
                timer.Tick += (s, e) => {
                    foreach (Form open in Application.OpenForms) {
                        // Any open form other than the one under test is taken to be the message
                        // box.
                        if (open != form) {
                            shown = (string)open.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(open);
                            open.Close();
                            // Stopping here keeps later ticks from closing other forms.
                            timer.Stop();
                            return;
                        }
                    }
                };
                timer.Start();
                // The click blocks until the box is closed, since the box runs its own message
                // loop.
                Find<Button>(form, button).PerformClick();
            }
            // Null if a tick never found a second form.
            return shown;
        }

        [Fact]
        public void LoadCreatesMissingFileFromTemplateAndSaveRoundTrips() {
            // The path the code writes (under the test host BaseDirectory lacks the trailing slash a start has).
            string path = AppDomain.CurrentDomain.BaseDirectory + ConfigurationManager.AppSettings["file"] + ".xml";
            // Deleting forces load down the template branch; a missing file is no error.
            File.Delete(path);

            using (var form = new frmMain()) {
                // Showing the form raises Load.
                form.Show();
                Assert.True(File.Exists(path));
                var table = (DataTable)Find<DataGridView>(form, "dgMain").DataSource;
                // The configured template is expected to yield exactly one row.
                Assert.Equal(1, table.Rows.Count);
                table.Rows[0]["key"] = "server";
                table.Rows[0]["value"] = "127.0.0.1";
                // The null value exercises the save step that turns nulls into empty strings.
                table.Rows.Add("port", DBNull.Value);
                Assert.Contains(path, ClickAndCloseMessage(form, "btnSaveMainSettings"));
            }

            // A new form has a fresh DataSet, so it reads the file just saved.
            using (var form = new frmMain()) {
                form.Show();
                var table = (DataTable)Find<DataGridView>(form, "dgMain").DataSource;
                Assert.Equal(2, table.Rows.Count);
                Assert.Equal("server", table.Rows[0]["key"]);
                Assert.Equal("127.0.0.1", table.Rows[0]["value"]);
                Assert.Equal("port", table.Rows[1]["key"]);
                Assert.Equal("", table.Rows[1]["value"]);
            }
        }

        [Fact]
        public void GuidButtonPutsNewGuidInTextBox() {
            using (var form = new frmMain()) {
                form.Show();
                // The GUID is checked only for parseable format.
                Find<Button>(form, "btnGUID").PerformClick();
                Assert.True(Guid.TryParse(Find<TextBox>(form, "txtGUID").Text, out _));
            }
        }
    }
}
