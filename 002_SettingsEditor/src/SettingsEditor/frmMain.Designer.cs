namespace SettingsEditor {
    
    
    public partial class frmMain : System.Windows.Forms.Form {

        private System.ComponentModel.IContainer components;

        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("TableLayoutPanel1")]
        private System.Windows.Forms.TableLayoutPanel _TableLayoutPanel1;

        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("dgMain")]
        private System.Windows.Forms.DataGridView _dgMain;

        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("btnSaveMainSettings")]
        private System.Windows.Forms.Button _btnSaveMainSettings;

        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("txtGUID")]
        private System.Windows.Forms.TextBox _txtGUID;

        [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("btnGUID")]
        private System.Windows.Forms.Button _btnGUID;

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        protected override void Dispose(bool disposing) {
            try {
                if (disposing && components != null) {
                    components.Dispose();
                }
            }
            finally {
                base.Dispose(disposing);
            }
        }

        [global::System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMain));
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.dgMain = new System.Windows.Forms.DataGridView();
            this.btnSaveMainSettings = new System.Windows.Forms.Button();
            this.txtGUID = new System.Windows.Forms.TextBox();
            this.btnGUID = new System.Windows.Forms.Button();
            this.TableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgMain)).BeginInit();
            this.SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.ColumnCount = 3;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 185F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 203F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 16F));
            this.TableLayoutPanel1.Controls.Add(this.btnGUID, 1, 0);
            this.TableLayoutPanel1.Controls.Add(this.dgMain, 0, 1);
            this.TableLayoutPanel1.Controls.Add(this.btnSaveMainSettings, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.txtGUID, 2, 0);
            this.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 2;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10F));
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 90F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(943, 540);
            this.TableLayoutPanel1.TabIndex = 0;
            // 
            // dgMain
            // 
            this.dgMain.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.TableLayoutPanel1.SetColumnSpan(this.dgMain, 3);
            this.dgMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgMain.Location = new System.Drawing.Point(4, 58);
            this.dgMain.Margin = new System.Windows.Forms.Padding(4);
            this.dgMain.Name = "dgMain";
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.HotTrack;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(177)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.InactiveCaption;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgMain.RowHeadersDefaultCellStyle = dataGridViewCellStyle1;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(177)));
            this.dgMain.RowsDefaultCellStyle = dataGridViewCellStyle2;
            this.dgMain.Size = new System.Drawing.Size(935, 478);
            this.dgMain.TabIndex = 16;
            // 
            // btnSaveMainSettings
            // 
            this.btnSaveMainSettings.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.btnSaveMainSettings.Location = new System.Drawing.Point(4, 4);
            this.btnSaveMainSettings.Margin = new System.Windows.Forms.Padding(4);
            this.btnSaveMainSettings.Name = "btnSaveMainSettings";
            this.btnSaveMainSettings.Size = new System.Drawing.Size(169, 46);
            this.btnSaveMainSettings.TabIndex = 17;
            this.btnSaveMainSettings.Text = "Save Settings";
            this.btnSaveMainSettings.UseVisualStyleBackColor = true;
            // 
            // txtGUID
            // 
            this.txtGUID.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.txtGUID.Location = new System.Drawing.Point(391, 16);
            this.txtGUID.Name = "txtGUID";
            this.txtGUID.Size = new System.Drawing.Size(549, 22);
            this.txtGUID.TabIndex = 18;
            // 
            // btnGUID
            // 
            this.btnGUID.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.btnGUID.Location = new System.Drawing.Point(189, 4);
            this.btnGUID.Margin = new System.Windows.Forms.Padding(4);
            this.btnGUID.Name = "btnGUID";
            this.btnGUID.Size = new System.Drawing.Size(169, 46);
            this.btnGUID.TabIndex = 19;
            this.btnGUID.Text = "Generate GUID";
            this.btnGUID.UseVisualStyleBackColor = true;
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(943, 540);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "frmMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Settings Editor";
            this.TableLayoutPanel1.ResumeLayout(false);
            this.TableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgMain)).EndInit();
            this.ResumeLayout(false);
        }
        internal virtual System.Windows.Forms.TableLayoutPanel TableLayoutPanel1 {
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            get {
                return this._TableLayoutPanel1;
            }
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._TableLayoutPanel1 = value;
            }
        }

        internal virtual System.Windows.Forms.DataGridView dgMain {
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            get {
                return this._dgMain;
            }
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._dgMain = value;
            }
        }

        internal virtual System.Windows.Forms.Button btnSaveMainSettings {
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            get {
                return this._btnSaveMainSettings;
            }
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                System.EventHandler clickHandler = new System.EventHandler(this.btnSaveMainSettings_Click);
                System.Windows.Forms.Button button = this._btnSaveMainSettings;
                if ((button != null)) {
                    button.Click -= clickHandler;
                }
                this._btnSaveMainSettings = value;
                button = this._btnSaveMainSettings;
                if ((button != null)) {
                    button.Click += clickHandler;
                }
            }
        }

        internal virtual System.Windows.Forms.TextBox txtGUID {
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            get {
                return this._txtGUID;
            }
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._txtGUID = value;
            }
        }

        internal virtual System.Windows.Forms.Button btnGUID {
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            get {
                return this._btnGUID;
            }
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                System.EventHandler clickHandler = new System.EventHandler(this.btnGUID_Click);
                System.Windows.Forms.Button button = this._btnGUID;
                if ((button != null)) {
                    button.Click -= clickHandler;
                }
                this._btnGUID = value;
                button = this._btnGUID;
                if ((button != null)) {
                    button.Click += clickHandler;
                }
            }
        }
    }
}
