<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFirstExport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFirstExport))
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnApproveImport = New System.Windows.Forms.Button()
        Me.btnApproveExport = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblProgressSub = New System.Windows.Forms.Label()
        Me.lblProgressMain = New System.Windows.Forms.Label()
        Me.ProgressBarMain = New System.Windows.Forms.ProgressBar()
        Me.ProgressBarSub = New System.Windows.Forms.ProgressBar()
        Me.panelImage = New System.Windows.Forms.Panel()
        Me.lblError = New System.Windows.Forms.Label()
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
        Me.btnBack.Enabled = False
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
        Me.btnCancel.Enabled = False
        Me.btnCancel.Location = New System.Drawing.Point(300, 443)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(167, 41)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblProgressSub
        '
        Me.lblProgressSub.AutoSize = True
        Me.lblProgressSub.Location = New System.Drawing.Point(333, 225)
        Me.lblProgressSub.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblProgressSub.Name = "lblProgressSub"
        Me.lblProgressSub.Size = New System.Drawing.Size(33, 17)
        Me.lblProgressSub.TabIndex = 13
        Me.lblProgressSub.Text = "Sub"
        '
        'lblProgressMain
        '
        Me.lblProgressMain.AutoSize = True
        Me.lblProgressMain.Location = New System.Drawing.Point(336, 101)
        Me.lblProgressMain.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblProgressMain.Name = "lblProgressMain"
        Me.lblProgressMain.Size = New System.Drawing.Size(38, 17)
        Me.lblProgressMain.TabIndex = 12
        Me.lblProgressMain.Text = "Main"
        '
        'ProgressBarMain
        '
        Me.ProgressBarMain.Location = New System.Drawing.Point(336, 132)
        Me.ProgressBarMain.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBarMain.Name = "ProgressBarMain"
        Me.ProgressBarMain.Size = New System.Drawing.Size(569, 54)
        Me.ProgressBarMain.TabIndex = 11
        '
        'ProgressBarSub
        '
        Me.ProgressBarSub.Location = New System.Drawing.Point(336, 255)
        Me.ProgressBarSub.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBarSub.Name = "ProgressBarSub"
        Me.ProgressBarSub.Size = New System.Drawing.Size(569, 54)
        Me.ProgressBarSub.TabIndex = 10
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
        'lblError
        '
        Me.lblError.AutoSize = True
        Me.lblError.ForeColor = System.Drawing.Color.Red
        Me.lblError.Location = New System.Drawing.Point(431, 58)
        Me.lblError.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(0, 17)
        Me.lblError.TabIndex = 14
        '
        'frmFirstExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(933, 489)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.lblProgressSub)
        Me.Controls.Add(Me.lblProgressMain)
        Me.Controls.Add(Me.ProgressBarMain)
        Me.Controls.Add(Me.ProgressBarSub)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.panelImage)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmFirstExport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Zendanor for QuickBooks Setup Wizard"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents panelImage As System.Windows.Forms.Panel
    Friend WithEvents btnApproveImport As System.Windows.Forms.Button
    Friend WithEvents btnApproveExport As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblProgressSub As System.Windows.Forms.Label
    Friend WithEvents lblProgressMain As System.Windows.Forms.Label
    Friend WithEvents ProgressBarMain As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBarSub As System.Windows.Forms.ProgressBar
    Friend WithEvents lblError As Label
    Public WithEvents backProcess As New System.ComponentModel.BackgroundWorker
End Class
