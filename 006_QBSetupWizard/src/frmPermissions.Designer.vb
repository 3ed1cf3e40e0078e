<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPermissions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPermissions))
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnApproveImport = New System.Windows.Forms.Button()
        Me.btnApproveExport = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnApproveExp = New System.Windows.Forms.Button()
        Me.txtCompany = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnOpenFile = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.picApprovedWrite = New System.Windows.Forms.PictureBox()
        Me.picApproveRead = New System.Windows.Forms.PictureBox()
        Me.picProgress2 = New System.Windows.Forms.PictureBox()
        Me.picProgress = New System.Windows.Forms.PictureBox()
        Me.btnApproveImp = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.panelImage = New System.Windows.Forms.Panel()
        Me.GroupBox1.SuspendLayout()
        CType(Me.picApprovedWrite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picApproveRead, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picProgress2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnNext
        '
        Me.btnNext.Enabled = False
        Me.btnNext.Location = New System.Drawing.Point(764, 443)
        Me.btnNext.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(167, 41)
        Me.btnNext.TabIndex = 4
        Me.btnNext.Text = "&Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnApproveImport
        '
        Me.btnApproveImport.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.btnApproveImport.Location = New System.Drawing.Point(91, 169)
        Me.btnApproveImport.Name = "btnApproveImport"
        Me.btnApproveImport.Size = New System.Drawing.Size(301, 92)
        Me.btnApproveImport.TabIndex = 1
        Me.btnApproveImport.Text = "Approve import to QuickBooks"
        Me.btnApproveImport.UseVisualStyleBackColor = True
        '
        'btnApproveExport
        '
        Me.btnApproveExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.btnApproveExport.Location = New System.Drawing.Point(91, 44)
        Me.btnApproveExport.Name = "btnApproveExport"
        Me.btnApproveExport.Size = New System.Drawing.Size(301, 92)
        Me.btnApproveExport.TabIndex = 0
        Me.btnApproveExport.Text = "Approve export from QuickBooks"
        Me.btnApproveExport.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(589, 443)
        Me.btnBack.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(167, 41)
        Me.btnBack.TabIndex = 8
        Me.btnBack.Text = "< &Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(300, 443)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(167, 41)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnApproveExp
        '
        Me.btnApproveExp.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.btnApproveExp.Location = New System.Drawing.Point(328, 89)
        Me.btnApproveExp.Margin = New System.Windows.Forms.Padding(4)
        Me.btnApproveExp.Name = "btnApproveExp"
        Me.btnApproveExp.Size = New System.Drawing.Size(179, 52)
        Me.btnApproveExp.TabIndex = 10
        Me.btnApproveExp.Text = "Allow READ"
        Me.btnApproveExp.UseVisualStyleBackColor = True
        '
        'txtCompany
        '
        Me.txtCompany.Location = New System.Drawing.Point(331, 42)
        Me.txtCompany.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Size = New System.Drawing.Size(536, 22)
        Me.txtCompany.TabIndex = 14
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(327, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(172, 17)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "QuickBooks Company file:"
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Location = New System.Drawing.Point(876, 42)
        Me.btnOpenFile.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(55, 26)
        Me.btnOpenFile.TabIndex = 15
        Me.btnOpenFile.Text = "..."
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.picApprovedWrite)
        Me.GroupBox1.Controls.Add(Me.picApproveRead)
        Me.GroupBox1.Controls.Add(Me.picProgress2)
        Me.GroupBox1.Controls.Add(Me.picProgress)
        Me.GroupBox1.Controls.Add(Me.btnApproveImp)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.btnApproveExp)
        Me.GroupBox1.Location = New System.Drawing.Point(331, 92)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(537, 306)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "QuickBooks Permissions"
        '
        'picApprovedWrite
        '
        Me.picApprovedWrite.BackColor = System.Drawing.Color.Transparent
        Me.picApprovedWrite.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picApprovedWrite.Image = CType(resources.GetObject("picApprovedWrite.Image"), System.Drawing.Image)
        Me.picApprovedWrite.Location = New System.Drawing.Point(112, 231)
        Me.picApprovedWrite.Margin = New System.Windows.Forms.Padding(4)
        Me.picApprovedWrite.Name = "picApprovedWrite"
        Me.picApprovedWrite.Size = New System.Drawing.Size(187, 52)
        Me.picApprovedWrite.TabIndex = 23
        Me.picApprovedWrite.TabStop = False
        Me.picApprovedWrite.Visible = False
        '
        'picApproveRead
        '
        Me.picApproveRead.BackColor = System.Drawing.Color.Transparent
        Me.picApproveRead.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picApproveRead.Image = CType(resources.GetObject("picApproveRead.Image"), System.Drawing.Image)
        Me.picApproveRead.Location = New System.Drawing.Point(112, 86)
        Me.picApproveRead.Margin = New System.Windows.Forms.Padding(4)
        Me.picApproveRead.Name = "picApproveRead"
        Me.picApproveRead.Size = New System.Drawing.Size(187, 54)
        Me.picApproveRead.TabIndex = 22
        Me.picApproveRead.TabStop = False
        Me.picApproveRead.Visible = False
        '
        'picProgress2
        '
        Me.picProgress2.BackColor = System.Drawing.Color.Transparent
        Me.picProgress2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picProgress2.Image = CType(resources.GetObject("picProgress2.Image"), System.Drawing.Image)
        Me.picProgress2.Location = New System.Drawing.Point(204, 222)
        Me.picProgress2.Margin = New System.Windows.Forms.Padding(4)
        Me.picProgress2.Name = "picProgress2"
        Me.picProgress2.Size = New System.Drawing.Size(95, 78)
        Me.picProgress2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picProgress2.TabIndex = 21
        Me.picProgress2.TabStop = False
        Me.picProgress2.Visible = False
        '
        'picProgress
        '
        Me.picProgress.BackColor = System.Drawing.Color.Transparent
        Me.picProgress.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picProgress.Image = CType(resources.GetObject("picProgress.Image"), System.Drawing.Image)
        Me.picProgress.Location = New System.Drawing.Point(204, 86)
        Me.picProgress.Margin = New System.Windows.Forms.Padding(4)
        Me.picProgress.Name = "picProgress"
        Me.picProgress.Size = New System.Drawing.Size(95, 78)
        Me.picProgress.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picProgress.TabIndex = 20
        Me.picProgress.TabStop = False
        Me.picProgress.Visible = False
        '
        'btnApproveImp
        '
        Me.btnApproveImp.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.btnApproveImp.Location = New System.Drawing.Point(328, 231)
        Me.btnApproveImp.Margin = New System.Windows.Forms.Padding(4)
        Me.btnApproveImp.Name = "btnApproveImp"
        Me.btnApproveImp.Size = New System.Drawing.Size(179, 52)
        Me.btnApproveImp.TabIndex = 19
        Me.btnApproveImp.Text = "Allow WRITE"
        Me.btnApproveImp.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 167)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(474, 40)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Please press the button below" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "and grant Zendanor permission to WRITE d" & _
    "ata into QuickBooks:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.Label2.Location = New System.Drawing.Point(7, 43)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(475, 40)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Please press the button below" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "and grant Zendanor permission to READ dat" & _
    "a from QuickBooks:"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'BackgroundWorker1
        '
        '
        'BackgroundWorker2
        '
        '
        'panelImage
        '
        Me.panelImage.BackgroundImage = CType(resources.GetObject("panelImage.BackgroundImage"), System.Drawing.Image)
        Me.panelImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.panelImage.Location = New System.Drawing.Point(8, 7)
        Me.panelImage.Margin = New System.Windows.Forms.Padding(4)
        Me.panelImage.Name = "panelImage"
        Me.panelImage.Size = New System.Drawing.Size(284, 412)
        Me.panelImage.TabIndex = 5
        '
        'frmPermissions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(933, 489)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtCompany)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnOpenFile)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.panelImage)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmPermissions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Zendanor for QuickBooks Setup Wizard"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.picApprovedWrite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picApproveRead, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picProgress2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents panelImage As System.Windows.Forms.Panel
    Friend WithEvents btnApproveImport As System.Windows.Forms.Button
    Friend WithEvents btnApproveExport As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnApproveExp As System.Windows.Forms.Button
    Friend WithEvents txtCompany As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOpenFile As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnApproveImp As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents picProgress As System.Windows.Forms.PictureBox
    Friend WithEvents picProgress2 As System.Windows.Forms.PictureBox
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents picApprovedWrite As System.Windows.Forms.PictureBox
    Friend WithEvents picApproveRead As System.Windows.Forms.PictureBox
End Class
