<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.FolderBrowser = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnRender = New System.Windows.Forms.Button()
        Me.RenderThread = New System.ComponentModel.BackgroundWorker()
        Me.Progress = New System.Windows.Forms.ProgressBar()
        Me.btnSelectFolder = New System.Windows.Forms.Button()
        Me.OpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbEffect = New System.Windows.Forms.ComboBox()
        Me.trkResolution = New System.Windows.Forms.TrackBar()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.asciiSettings = New System.Windows.Forms.Panel()
        Me.lblFont = New System.Windows.Forms.Label()
        Me.btnFont = New System.Windows.Forms.Button()
        Me.radBlack = New System.Windows.Forms.RadioButton()
        Me.pointillismSettings = New System.Windows.Forms.Panel()
        Me.radWhite = New System.Windows.Forms.RadioButton()
        Me.chkColor = New System.Windows.Forms.CheckBox()
        Me.FontBrowser = New System.Windows.Forms.FontDialog()
        Me.Preview = New Video_Effects.DBPanel()
        CType(Me.trkResolution, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.asciiSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'FolderBrowser
        '
        Me.FolderBrowser.Description = "Select the folder to render frames into."
        '
        'btnRender
        '
        Me.btnRender.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRender.Enabled = False
        Me.btnRender.Location = New System.Drawing.Point(327, 404)
        Me.btnRender.Name = "btnRender"
        Me.btnRender.Size = New System.Drawing.Size(75, 23)
        Me.btnRender.TabIndex = 1
        Me.btnRender.Text = "Render"
        Me.btnRender.UseVisualStyleBackColor = True
        '
        'RenderThread
        '
        Me.RenderThread.WorkerReportsProgress = True
        Me.RenderThread.WorkerSupportsCancellation = True
        '
        'Progress
        '
        Me.Progress.Location = New System.Drawing.Point(11, 267)
        Me.Progress.Name = "Progress"
        Me.Progress.Size = New System.Drawing.Size(391, 23)
        Me.Progress.TabIndex = 2
        '
        'btnSelectFolder
        '
        Me.btnSelectFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectFolder.Location = New System.Drawing.Point(246, 404)
        Me.btnSelectFolder.Name = "btnSelectFolder"
        Me.btnSelectFolder.Size = New System.Drawing.Size(75, 23)
        Me.btnSelectFolder.TabIndex = 3
        Me.btnSelectFolder.Text = "Load"
        Me.btnSelectFolder.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 306)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Effect:"
        '
        'cmbEffect
        '
        Me.cmbEffect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEffect.FormattingEnabled = True
        Me.cmbEffect.Items.AddRange(New Object() {"Pointillism", "Ascii"})
        Me.cmbEffect.Location = New System.Drawing.Point(56, 303)
        Me.cmbEffect.Name = "cmbEffect"
        Me.cmbEffect.Size = New System.Drawing.Size(171, 21)
        Me.cmbEffect.TabIndex = 4
        '
        'trkResolution
        '
        Me.trkResolution.Location = New System.Drawing.Point(71, 330)
        Me.trkResolution.Maximum = 50
        Me.trkResolution.Minimum = 3
        Me.trkResolution.Name = "trkResolution"
        Me.trkResolution.Size = New System.Drawing.Size(156, 45)
        Me.trkResolution.TabIndex = 6
        Me.trkResolution.Value = 25
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 333)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Resolution:"
        '
        'asciiSettings
        '
        Me.asciiSettings.Controls.Add(Me.lblFont)
        Me.asciiSettings.Controls.Add(Me.btnFont)
        Me.asciiSettings.Controls.Add(Me.radBlack)
        Me.asciiSettings.Controls.Add(Me.pointillismSettings)
        Me.asciiSettings.Controls.Add(Me.radWhite)
        Me.asciiSettings.Controls.Add(Me.chkColor)
        Me.asciiSettings.Location = New System.Drawing.Point(244, 303)
        Me.asciiSettings.Name = "asciiSettings"
        Me.asciiSettings.Size = New System.Drawing.Size(156, 95)
        Me.asciiSettings.TabIndex = 8
        Me.asciiSettings.Visible = False
        '
        'lblFont
        '
        Me.lblFont.AutoSize = True
        Me.lblFont.Location = New System.Drawing.Point(45, 74)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(27, 13)
        Me.lblFont.TabIndex = 8
        Me.lblFont.Text = "Arial"
        '
        'btnFont
        '
        Me.btnFont.Location = New System.Drawing.Point(3, 69)
        Me.btnFont.Name = "btnFont"
        Me.btnFont.Size = New System.Drawing.Size(37, 23)
        Me.btnFont.TabIndex = 7
        Me.btnFont.Text = "Font"
        Me.btnFont.UseVisualStyleBackColor = True
        '
        'radBlack
        '
        Me.radBlack.AutoSize = True
        Me.radBlack.Location = New System.Drawing.Point(3, 49)
        Me.radBlack.Name = "radBlack"
        Me.radBlack.Size = New System.Drawing.Size(113, 17)
        Me.radBlack.TabIndex = 2
        Me.radBlack.Text = "Black Background"
        Me.radBlack.UseVisualStyleBackColor = True
        '
        'pointillismSettings
        '
        Me.pointillismSettings.Location = New System.Drawing.Point(0, 0)
        Me.pointillismSettings.Name = "pointillismSettings"
        Me.pointillismSettings.Size = New System.Drawing.Size(156, 95)
        Me.pointillismSettings.TabIndex = 9
        '
        'radWhite
        '
        Me.radWhite.AutoSize = True
        Me.radWhite.Checked = True
        Me.radWhite.Location = New System.Drawing.Point(3, 26)
        Me.radWhite.Name = "radWhite"
        Me.radWhite.Size = New System.Drawing.Size(114, 17)
        Me.radWhite.TabIndex = 1
        Me.radWhite.TabStop = True
        Me.radWhite.Text = "White Background"
        Me.radWhite.UseVisualStyleBackColor = True
        '
        'chkColor
        '
        Me.chkColor.AutoSize = True
        Me.chkColor.Location = New System.Drawing.Point(3, 3)
        Me.chkColor.Name = "chkColor"
        Me.chkColor.Size = New System.Drawing.Size(50, 17)
        Me.chkColor.TabIndex = 0
        Me.chkColor.Text = "Color"
        Me.chkColor.UseVisualStyleBackColor = True
        '
        'FontBrowser
        '
        Me.FontBrowser.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!)
        Me.FontBrowser.MaxSize = 30
        Me.FontBrowser.MinSize = 30
        '
        'Preview
        '
        Me.Preview.AutoSize = True
        Me.Preview.BackColor = System.Drawing.Color.Black
        Me.Preview.Location = New System.Drawing.Point(10, 12)
        Me.Preview.Name = "Preview"
        Me.Preview.Size = New System.Drawing.Size(391, 244)
        Me.Preview.TabIndex = 0
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(410, 439)
        Me.Controls.Add(Me.asciiSettings)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.trkResolution)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbEffect)
        Me.Controls.Add(Me.btnSelectFolder)
        Me.Controls.Add(Me.Progress)
        Me.Controls.Add(Me.btnRender)
        Me.Controls.Add(Me.Preview)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.Text = "Video Effects"
        CType(Me.trkResolution, System.ComponentModel.ISupportInitialize).EndInit()
        Me.asciiSettings.ResumeLayout(False)
        Me.asciiSettings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FolderBrowser As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Preview As Video_Effects.DBPanel
    Friend WithEvents btnRender As System.Windows.Forms.Button
    Friend WithEvents RenderThread As System.ComponentModel.BackgroundWorker
    Friend WithEvents Progress As System.Windows.Forms.ProgressBar
    Friend WithEvents btnSelectFolder As System.Windows.Forms.Button
    Friend WithEvents OpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbEffect As System.Windows.Forms.ComboBox
    Friend WithEvents trkResolution As System.Windows.Forms.TrackBar
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents asciiSettings As System.Windows.Forms.Panel
    Friend WithEvents radBlack As System.Windows.Forms.RadioButton
    Friend WithEvents radWhite As System.Windows.Forms.RadioButton
    Friend WithEvents chkColor As System.Windows.Forms.CheckBox
    Friend WithEvents pointillismSettings As System.Windows.Forms.Panel
    Friend WithEvents FontBrowser As System.Windows.Forms.FontDialog
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents btnFont As System.Windows.Forms.Button

End Class
