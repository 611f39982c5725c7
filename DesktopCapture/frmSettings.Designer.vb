<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Me.lblDisplay = New System.Windows.Forms.Label()
        Me.cboDisplay = New System.Windows.Forms.ComboBox()
        Me.lblAudio = New System.Windows.Forms.Label()
        Me.cboAudio = New System.Windows.Forms.ComboBox()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.nudPort = New System.Windows.Forms.NumericUpDown()
        Me.chkMinimise = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New DesktopCapture.UIButton()
        Me.cmdCancel = New DesktopCapture.UIButton()
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblDisplay
        '
        Me.lblDisplay.ForeColor = System.Drawing.Color.White
        Me.lblDisplay.Location = New System.Drawing.Point(12, 15)
        Me.lblDisplay.Name = "lblDisplay"
        Me.lblDisplay.Size = New System.Drawing.Size(100, 21)
        Me.lblDisplay.TabIndex = 0
        Me.lblDisplay.Text = Lang.GetText("Display", "")
        '
        'cboDisplay
        '
        Me.cboDisplay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDisplay.Location = New System.Drawing.Point(120, 12)
        Me.cboDisplay.Name = "cboDisplay"
        Me.cboDisplay.Size = New System.Drawing.Size(260, 21)
        Me.cboDisplay.TabIndex = 1
        '
        'lblAudio
        '
        Me.lblAudio.ForeColor = System.Drawing.Color.White
        Me.lblAudio.Location = New System.Drawing.Point(12, 45)
        Me.lblAudio.Name = "lblAudio"
        Me.lblAudio.Size = New System.Drawing.Size(100, 21)
        Me.lblAudio.TabIndex = 2
        Me.lblAudio.Text = Lang.GetText("AudioDevice", "")
        '
        'cboAudio
        '
        Me.cboAudio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudio.Location = New System.Drawing.Point(120, 42)
        Me.cboAudio.Name = "cboAudio"
        Me.cboAudio.Size = New System.Drawing.Size(260, 21)
        Me.cboAudio.TabIndex = 3
        '
        'lblPort
        '
        Me.lblPort.ForeColor = System.Drawing.Color.White
        Me.lblPort.Location = New System.Drawing.Point(12, 75)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(100, 21)
        Me.lblPort.TabIndex = 4
        Me.lblPort.Text = Lang.GetText("Port", "")
        '
        'nudPort
        '
        Me.nudPort.Location = New System.Drawing.Point(120, 72)
        Me.nudPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPort.Name = "nudPort"
        Me.nudPort.Size = New System.Drawing.Size(80, 20)
        Me.nudPort.TabIndex = 5
        Me.nudPort.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkMinimise
        '
        Me.chkMinimise.ForeColor = System.Drawing.Color.White
        Me.chkMinimise.Location = New System.Drawing.Point(120, 102)
        Me.chkMinimise.Name = "chkMinimise"
        Me.chkMinimise.Size = New System.Drawing.Size(260, 21)
        Me.chkMinimise.TabIndex = 6
        Me.chkMinimise.Text = Lang.GetText("Minimise", "")
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(200, 135)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(85, 30)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = Lang.GetText("OK", "")
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(295, 135)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(85, 30)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = Lang.GetText("Cancel", "")
        '
        'frmSettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(35, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(392, 177)
        Me.Controls.Add(Me.lblDisplay)
        Me.Controls.Add(Me.cboDisplay)
        Me.Controls.Add(Me.lblAudio)
        Me.Controls.Add(Me.cboAudio)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.nudPort)
        Me.Controls.Add(Me.chkMinimise)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = Lang.GetText("Settings", "")
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblDisplay As System.Windows.Forms.Label
    Friend WithEvents cboDisplay As System.Windows.Forms.ComboBox
    Friend WithEvents lblAudio As System.Windows.Forms.Label
    Friend WithEvents cboAudio As System.Windows.Forms.ComboBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents nudPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkMinimise As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As UIButton
    Friend WithEvents cmdCancel As UIButton

End Class
