<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QBEditor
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.tabPager = New System.Windows.Forms.TabControl
        Me.tabMain = New System.Windows.Forms.TabPage
        Me.Button1 = New System.Windows.Forms.Button
        Me.btnSaveMain = New System.Windows.Forms.Button
        Me.dgMain = New System.Windows.Forms.DataGridView
        Me.tabHeaders = New System.Windows.Forms.TabPage
        Me.btnLoadSourceHeaders = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmboDocType = New System.Windows.Forms.ComboBox
        Me.btnSaveHeaders = New System.Windows.Forms.Button
        Me.dgHeaders = New System.Windows.Forms.DataGridView
        Me.tabItems = New System.Windows.Forms.TabPage
        Me.btnLoadItems = New System.Windows.Forms.Button
        Me.btnItmes = New System.Windows.Forms.Button
        Me.dgItems = New System.Windows.Forms.DataGridView
        Me.tabAccounts = New System.Windows.Forms.TabPage
        Me.btnLoadAccounts = New System.Windows.Forms.Button
        Me.btnSaveAccounts = New System.Windows.Forms.Button
        Me.dgAccounts = New System.Windows.Forms.DataGridView
        Me.tabPager.SuspendLayout()
        Me.tabMain.SuspendLayout()
        CType(Me.dgMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabHeaders.SuspendLayout()
        CType(Me.dgHeaders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabItems.SuspendLayout()
        CType(Me.dgItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabAccounts.SuspendLayout()
        CType(Me.dgAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'tabPager
        '
        Me.tabPager.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.tabPager.Controls.Add(Me.tabMain)
        Me.tabPager.Controls.Add(Me.tabHeaders)
        Me.tabPager.Controls.Add(Me.tabItems)
        Me.tabPager.Controls.Add(Me.tabAccounts)
        Me.tabPager.Location = New System.Drawing.Point(2, 12)
        Me.tabPager.Multiline = True
        Me.tabPager.Name = "tabPager"
        Me.tabPager.SelectedIndex = 0
        Me.tabPager.Size = New System.Drawing.Size(914, 513)
        Me.tabPager.TabIndex = 0
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.Button1)
        Me.tabMain.Controls.Add(Me.btnSaveMain)
        Me.tabMain.Controls.Add(Me.dgMain)
        Me.tabMain.Location = New System.Drawing.Point(23, 4)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Padding = New System.Windows.Forms.Padding(3)
        Me.tabMain.Size = New System.Drawing.Size(887, 505)
        Me.tabMain.TabIndex = 0
        Me.tabMain.Text = "Main Settings"
        Me.tabMain.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(234, 1)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(111, 23)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = "Test Connection"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnSaveMain
        '
        Me.btnSaveMain.Location = New System.Drawing.Point(12, 1)
        Me.btnSaveMain.Name = "btnSaveMain"
        Me.btnSaveMain.Size = New System.Drawing.Size(127, 23)
        Me.btnSaveMain.TabIndex = 14
        Me.btnSaveMain.Text = "Save to Main Settings"
        Me.btnSaveMain.UseVisualStyleBackColor = True
        '
        'dgMain
        '
        Me.dgMain.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgMain.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgMain.Location = New System.Drawing.Point(12, 28)
        Me.dgMain.Name = "dgMain"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.InactiveCaption
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgMain.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.dgMain.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.dgMain.Size = New System.Drawing.Size(869, 471)
        Me.dgMain.TabIndex = 13
        '
        'tabHeaders
        '
        Me.tabHeaders.Controls.Add(Me.btnLoadSourceHeaders)
        Me.tabHeaders.Controls.Add(Me.Label1)
        Me.tabHeaders.Controls.Add(Me.cmboDocType)
        Me.tabHeaders.Controls.Add(Me.btnSaveHeaders)
        Me.tabHeaders.Controls.Add(Me.dgHeaders)
        Me.tabHeaders.Location = New System.Drawing.Point(23, 4)
        Me.tabHeaders.Name = "tabHeaders"
        Me.tabHeaders.Size = New System.Drawing.Size(887, 505)
        Me.tabHeaders.TabIndex = 4
        Me.tabHeaders.Text = " Headers"
        Me.tabHeaders.UseVisualStyleBackColor = True
        '
        'btnLoadSourceHeaders
        '
        Me.btnLoadSourceHeaders.Location = New System.Drawing.Point(153, 3)
        Me.btnLoadSourceHeaders.Name = "btnLoadSourceHeaders"
        Me.btnLoadSourceHeaders.Size = New System.Drawing.Size(126, 23)
        Me.btnLoadSourceHeaders.TabIndex = 22
        Me.btnLoadSourceHeaders.Text = "Load Optional Headers"
        Me.btnLoadSourceHeaders.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(311, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Select Document Type:"
        '
        'cmboDocType
        '
        Me.cmboDocType.FormattingEnabled = True
        Me.cmboDocType.Items.AddRange(New Object() {"Sales Order", "Invoice", "Estimate", "Credit Memo", "Changing"})
        Me.cmboDocType.Location = New System.Drawing.Point(436, 5)
        Me.cmboDocType.Name = "cmboDocType"
        Me.cmboDocType.Size = New System.Drawing.Size(159, 21)
        Me.cmboDocType.TabIndex = 18
        '
        'btnSaveHeaders
        '
        Me.btnSaveHeaders.Location = New System.Drawing.Point(9, 3)
        Me.btnSaveHeaders.Name = "btnSaveHeaders"
        Me.btnSaveHeaders.Size = New System.Drawing.Size(138, 23)
        Me.btnSaveHeaders.TabIndex = 16
        Me.btnSaveHeaders.Text = "Save  Source-Target Headers "
        Me.btnSaveHeaders.UseVisualStyleBackColor = True
        '
        'dgHeaders
        '
        Me.dgHeaders.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgHeaders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgHeaders.DefaultCellStyle = DataGridViewCellStyle6
        Me.dgHeaders.Location = New System.Drawing.Point(9, 30)
        Me.dgHeaders.Name = "dgHeaders"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.InactiveCaption
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgHeaders.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.dgHeaders.RowsDefaultCellStyle = DataGridViewCellStyle10
        Me.dgHeaders.Size = New System.Drawing.Size(869, 471)
        Me.dgHeaders.TabIndex = 15
        '
        'tabItems
        '
        Me.tabItems.Controls.Add(Me.btnLoadItems)
        Me.tabItems.Controls.Add(Me.btnItmes)
        Me.tabItems.Controls.Add(Me.dgItems)
        Me.tabItems.Location = New System.Drawing.Point(23, 4)
        Me.tabItems.Name = "tabItems"
        Me.tabItems.Size = New System.Drawing.Size(887, 505)
        Me.tabItems.TabIndex = 5
        Me.tabItems.Text = " Items"
        Me.tabItems.UseVisualStyleBackColor = True
        '
        'btnLoadItems
        '
        Me.btnLoadItems.Location = New System.Drawing.Point(209, 3)
        Me.btnLoadItems.Name = "btnLoadItems"
        Me.btnLoadItems.Size = New System.Drawing.Size(167, 23)
        Me.btnLoadItems.TabIndex = 19
        Me.btnLoadItems.Text = "Load Source Items"
        Me.btnLoadItems.UseVisualStyleBackColor = True
        '
        'btnItmes
        '
        Me.btnItmes.Location = New System.Drawing.Point(9, 3)
        Me.btnItmes.Name = "btnItmes"
        Me.btnItmes.Size = New System.Drawing.Size(167, 23)
        Me.btnItmes.TabIndex = 18
        Me.btnItmes.Text = "Save  Source-Target Items "
        Me.btnItmes.UseVisualStyleBackColor = True
        '
        'dgItems
        '
        Me.dgItems.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgItems.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgItems.DefaultCellStyle = DataGridViewCellStyle9
        Me.dgItems.Location = New System.Drawing.Point(9, 30)
        Me.dgItems.Name = "dgItems"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.InactiveCaption
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgItems.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.dgItems.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.dgItems.Size = New System.Drawing.Size(869, 471)
        Me.dgItems.TabIndex = 17
        '
        'tabAccounts
        '
        Me.tabAccounts.Controls.Add(Me.btnLoadAccounts)
        Me.tabAccounts.Controls.Add(Me.btnSaveAccounts)
        Me.tabAccounts.Controls.Add(Me.dgAccounts)
        Me.tabAccounts.Location = New System.Drawing.Point(23, 4)
        Me.tabAccounts.Name = "tabAccounts"
        Me.tabAccounts.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAccounts.Size = New System.Drawing.Size(887, 505)
        Me.tabAccounts.TabIndex = 6
        Me.tabAccounts.Text = "Accounts"
        Me.tabAccounts.UseVisualStyleBackColor = True
        '
        'btnLoadAccounts
        '
        Me.btnLoadAccounts.Location = New System.Drawing.Point(153, 3)
        Me.btnLoadAccounts.Name = "btnLoadAccounts"
        Me.btnLoadAccounts.Size = New System.Drawing.Size(126, 23)
        Me.btnLoadAccounts.TabIndex = 25
        Me.btnLoadAccounts.Text = "Load Optional Fields"
        Me.btnLoadAccounts.UseVisualStyleBackColor = True
        '
        'btnSaveAccounts
        '
        Me.btnSaveAccounts.Location = New System.Drawing.Point(9, 3)
        Me.btnSaveAccounts.Name = "btnSaveAccounts"
        Me.btnSaveAccounts.Size = New System.Drawing.Size(138, 23)
        Me.btnSaveAccounts.TabIndex = 24
        Me.btnSaveAccounts.Text = "Save  Source-Target Headers "
        Me.btnSaveAccounts.UseVisualStyleBackColor = True
        '
        'dgAccounts
        '
        Me.dgAccounts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgAccounts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgAccounts.DefaultCellStyle = DataGridViewCellStyle11
        Me.dgAccounts.Location = New System.Drawing.Point(9, 30)
        Me.dgAccounts.Name = "dgAccounts"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.InactiveCaption
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgAccounts.RowHeadersDefaultCellStyle = DataGridViewCellStyle12
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.dgAccounts.RowsDefaultCellStyle = DataGridViewCellStyle8
        Me.dgAccounts.Size = New System.Drawing.Size(869, 471)
        Me.dgAccounts.TabIndex = 23
        '
        'QBEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(921, 527)
        Me.Controls.Add(Me.tabPager)
        Me.MaximizeBox = False
        Me.Name = "QBEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Importer Editor"
        Me.tabPager.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        CType(Me.dgMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabHeaders.ResumeLayout(False)
        Me.tabHeaders.PerformLayout()
        CType(Me.dgHeaders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabItems.ResumeLayout(False)
        CType(Me.dgItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabAccounts.ResumeLayout(False)
        CType(Me.dgAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tabPager As System.Windows.Forms.TabControl
    Friend WithEvents tabMain As System.Windows.Forms.TabPage
    Friend WithEvents btnSaveMain As System.Windows.Forms.Button
    Friend WithEvents dgMain As System.Windows.Forms.DataGridView
    Friend WithEvents tabHeaders As System.Windows.Forms.TabPage
    Friend WithEvents btnSaveHeaders As System.Windows.Forms.Button
    Friend WithEvents dgHeaders As System.Windows.Forms.DataGridView
    Friend WithEvents tabItems As System.Windows.Forms.TabPage
    Friend WithEvents btnItmes As System.Windows.Forms.Button
    Friend WithEvents dgItems As System.Windows.Forms.DataGridView
    Friend WithEvents btnLoadItems As System.Windows.Forms.Button
    Friend WithEvents cmboDocType As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnLoadSourceHeaders As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents tabAccounts As System.Windows.Forms.TabPage
    Friend WithEvents btnLoadAccounts As System.Windows.Forms.Button
    Friend WithEvents btnSaveAccounts As System.Windows.Forms.Button
    Friend WithEvents dgAccounts As System.Windows.Forms.DataGridView

End Class
