/*
 * Edits a table kept in an XML file in the program folder; the file's base name and a fallback XML
 * template come from appSettings "file" and "xml". Loading reads the file into dsMain, or first
 * creates it from the template, then binds the grid to the first table. Saving blanks nulls,
 * commits edits and rewrites the file with its schema.
 */
using System;
using System.Configuration;
using System.Data;
using System.IO;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace SettingsEditor {
    
    
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class frmMain : System.Windows.Forms.Form {
        
        private System.Data.DataSet dsMain;
        
        public frmMain() {
            Load += new System.EventHandler(frmMain_Load);
            dsMain = new System.Data.DataSet();
            InitializeComponent();
        }

        /// <summary>
        /// Adds a key/value row and commits it at once, so the row is left Unchanged rather than
        /// Added.
        /// </summary>
        private void AddMainTblKey(DataTable mainTbl, string keyName, string sValue = "") {
            var dr = mainTbl.Rows.Add();
            dr["key"] = keyName;
            dr["value"] = sValue;
            mainTbl.AcceptChanges();
        }
        
        private void SaveToXML(DataSet dsTemp, string stype) {
            foreach (DataRow r in dsTemp.Tables[0].Rows) {
                // Fields of a deleted row cannot be read, so such rows are skipped.
                if (r.RowState != DataRowState.Deleted) {
                    foreach (DataColumn c in r.Table.Columns) {
                        // A new row "port" with no value is saved, and reloads, with value "".
                        if (Information.IsDBNull(r[c.ColumnName])) r[c.ColumnName] = "";
                    }
                }
            }

            // Commits edits, dropping deleted rows and marking the rest Unchanged before writing.
            dsTemp.AcceptChanges();

            SaveDataSet(dsTemp, stype);
            Interaction.MsgBox("Saved successfully To : " + AppDomain.CurrentDomain.BaseDirectory + stype + ".xml", MsgBoxStyle.OkOnly);
        }
        
        private void frmMain_Load(object sender, EventArgs e) {
            dgMain.DataSource = null;
            LoadFile(ConfigurationSettings.AppSettings["file"], dsMain, ConfigurationSettings.AppSettings["xml"]);
            // Assumes the file or template produced at least one table.
            dgMain.DataSource = dsMain.Tables[0];
        }
        
        private void LoadFile(string stype, DataSet tempds, string xmlTemplate) {
            if (File.Exists(AppDomain.CurrentDomain.BaseDirectory + stype + ".xml")) {
                // An existing file is read only into an empty DataSet; otherwise nothing is
                // loaded.
                if (tempds.Tables.Count == 0) tempds.ReadXml(AppDomain.CurrentDomain.BaseDirectory + stype + ".xml");
            } else {
                // Trimming removes whitespace that would otherwise precede an XML declaration and
                // break parsing.
                StringReader reader = new StringReader(xmlTemplate.Trim());
                tempds.ReadXml(reader);

                // Writing the template out makes the next start take the File.Exists branch.
                this.SaveDataSet(tempds, stype);
            }
        }

        private void SaveDataSet(DataSet ds, string filename) {
            // The embedded schema lets a reload rebuild the columns even when the table is empty.
            ds.WriteXml(AppDomain.CurrentDomain.BaseDirectory + filename + ".xml", XmlWriteMode.WriteSchema);
        }
        
        private void dgMain_CellContentClick(object sender, DataGridViewCellEventArgs e) {
        }
        
        private void btnSaveMainSettings_Click(object sender, EventArgs e) {
            SaveToXML(dsMain, ConfigurationSettings.AppSettings["file"]);
        }

        private void btnGUID_Click(object sender, EventArgs e) {
            txtGUID.Text = Guid.NewGuid().ToString();
        }
    }
}
