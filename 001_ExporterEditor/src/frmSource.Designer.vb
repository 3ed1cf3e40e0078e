<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSource
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSettingID = New System.Windows.Forms.TextBox()
        Me.RadioDelimited = New System.Windows.Forms.RadioButton()
        Me.RadioFixed = New System.Windows.Forms.RadioButton()
        Me.RadioExcel = New System.Windows.Forms.RadioButton()
        Me.RadioODBC = New System.Windows.Forms.RadioButton()
        Me.RadioSQL = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmboTypes = New System.Windows.Forms.ComboBox()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtSettingID)
        Me.GroupBox1.Controls.Add(Me.RadioDelimited)
        Me.GroupBox1.Controls.Add(Me.RadioFixed)
        Me.GroupBox1.Controls.Add(Me.RadioExcel)
        Me.GroupBox1.Controls.Add(Me.RadioODBC)
        Me.GroupBox1.Controls.Add(Me.RadioSQL)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtSource)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.cmboTypes)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 21)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(551, 299)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "New File Setting"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Setting name:"
        '
        'txtSettingID
        '
        Me.txtSettingID.Location = New System.Drawing.Point(130, 33)
        Me.txtSettingID.Name = "txtSettingID"
        Me.txtSettingID.Size = New System.Drawing.Size(250, 22)
        Me.txtSettingID.TabIndex = 1
        '
        'RadioDelimited
        '
        Me.RadioDelimited.AutoSize = True
        Me.RadioDelimited.Checked = True
        Me.RadioDelimited.Location = New System.Drawing.Point(19, 75)
        Me.RadioDelimited.Name = "RadioDelimited"
        Me.RadioDelimited.TabIndex = 2
        Me.RadioDelimited.TabStop = True
        Me.RadioDelimited.Text = "Delimited text file"
        '
        'RadioFixed
        '
        Me.RadioFixed.AutoSize = True
        Me.RadioFixed.Location = New System.Drawing.Point(19, 105)
        Me.RadioFixed.Name = "RadioFixed"
        Me.RadioFixed.TabIndex = 3
        Me.RadioFixed.Text = "Fixed width text file"
        '
        'RadioExcel
        '
        Me.RadioExcel.AutoSize = True
        Me.RadioExcel.Location = New System.Drawing.Point(19, 135)
        Me.RadioExcel.Name = "RadioExcel"
        Me.RadioExcel.TabIndex = 4
        Me.RadioExcel.Text = "Excel file"
        '
        'RadioODBC
        '
        Me.RadioODBC.AutoSize = True
        Me.RadioODBC.Location = New System.Drawing.Point(280, 75)
        Me.RadioODBC.Name = "RadioODBC"
        Me.RadioODBC.TabIndex = 5
        Me.RadioODBC.Text = "ODBC"
        '
        'RadioSQL
        '
        Me.RadioSQL.AutoSize = True
        Me.RadioSQL.Location = New System.Drawing.Point(280, 105)
        Me.RadioSQL.Name = "RadioSQL"
        Me.RadioSQL.TabIndex = 6
        Me.RadioSQL.Text = "SQL Server"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 184)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Source file:"
        '
        'txtSource
        '
        Me.txtSource.Location = New System.Drawing.Point(130, 181)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.Size = New System.Drawing.Size(400, 22)
        Me.txtSource.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 230)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Data Type:"
        '
        'cmboTypes
        '
        Me.cmboTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboTypes.Items.AddRange(New Object() {"Items", "Accounts", "Contacts", "Balance Details", "Sales History", "Accounts Catalogs", ""})
        Me.cmboTypes.Location = New System.Drawing.Point(130, 227)
        Me.cmboTypes.Name = "cmboTypes"
        Me.cmboTypes.Size = New System.Drawing.Size(250, 24)
        Me.cmboTypes.TabIndex = 8
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Location = New System.Drawing.Point(309, 343)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(76, 28)
        Me.Cancel_Button.TabIndex = 10
        Me.Cancel_Button.Text = "Cancel"
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(477, 343)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(82, 28)
        Me.OK_Button.TabIndex = 9
        Me.OK_Button.Text = "&Next>"
        '
        'frmSource
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(580, 388)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSource"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Data Source"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSettingID As System.Windows.Forms.TextBox
    Friend WithEvents RadioDelimited As System.Windows.Forms.RadioButton
    Friend WithEvents RadioFixed As System.Windows.Forms.RadioButton
    Friend WithEvents RadioExcel As System.Windows.Forms.RadioButton
    Friend WithEvents RadioODBC As System.Windows.Forms.RadioButton
    Friend WithEvents RadioSQL As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmboTypes As System.Windows.Forms.ComboBox
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button
End Class
