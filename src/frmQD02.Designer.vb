<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQD02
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
        Me.lblVersion = New System.Windows.Forms.Label
        Me.chkPower = New System.Windows.Forms.CheckBox
        Me.chkCrosshair = New System.Windows.Forms.CheckBox
        Me.chkMonitorTemp = New System.Windows.Forms.CheckBox
        Me.chkQ1 = New System.Windows.Forms.CheckBox
        Me.chkQ2 = New System.Windows.Forms.CheckBox
        Me.chkQ3 = New System.Windows.Forms.CheckBox
        Me.chkQ4 = New System.Windows.Forms.CheckBox
        Me.lblIntensity = New System.Windows.Forms.Label
        Me.nudIntensity = New System.Windows.Forms.NumericUpDown
        Me.lblMaxIntensity = New System.Windows.Forms.Label
        Me.nudMaxIntensity = New System.Windows.Forms.NumericUpDown
        Me.lblMode = New System.Windows.Forms.Label
        Me.cboMode = New System.Windows.Forms.ComboBox
        Me.lblOntime = New System.Windows.Forms.Label
        Me.nudOntime = New System.Windows.Forms.NumericUpDown
        Me.lblDelay = New System.Windows.Forms.Label
        Me.nudDelay = New System.Windows.Forms.NumericUpDown
        Me.lblDuration = New System.Windows.Forms.Label
        Me.nudDuration = New System.Windows.Forms.NumericUpDown
        Me.btnStrobeSet = New System.Windows.Forms.Button
        Me.btnTrigger = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnRestore = New System.Windows.Forms.Button
        Me.lblStatus = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(12, 12)
        Me.lblVersion.AutoSize = True
        '
        'chkPower
        '
        Me.chkPower.Location = New System.Drawing.Point(12, 40)
        Me.chkPower.AutoSize = True
        Me.chkPower.Text = "Power"
        '
        'chkCrosshair
        '
        Me.chkCrosshair.Location = New System.Drawing.Point(110, 40)
        Me.chkCrosshair.AutoSize = True
        Me.chkCrosshair.Text = "Crosshair"
        '
        'chkMonitorTemp
        '
        Me.chkMonitorTemp.Location = New System.Drawing.Point(220, 40)
        Me.chkMonitorTemp.AutoSize = True
        Me.chkMonitorTemp.Text = "Monitor temperature"
        '
        'chkQ1
        '
        Me.chkQ1.Location = New System.Drawing.Point(12, 70)
        Me.chkQ1.AutoSize = True
        Me.chkQ1.Text = "Quadrant 1"
        '
        'chkQ2
        '
        Me.chkQ2.Location = New System.Drawing.Point(110, 70)
        Me.chkQ2.AutoSize = True
        Me.chkQ2.Text = "Quadrant 2"
        '
        'chkQ3
        '
        Me.chkQ3.Location = New System.Drawing.Point(220, 70)
        Me.chkQ3.AutoSize = True
        Me.chkQ3.Text = "Quadrant 3"
        '
        'chkQ4
        '
        Me.chkQ4.Location = New System.Drawing.Point(330, 70)
        Me.chkQ4.AutoSize = True
        Me.chkQ4.Text = "Quadrant 4"
        '
        'lblIntensity
        '
        Me.lblIntensity.Location = New System.Drawing.Point(12, 102)
        Me.lblIntensity.AutoSize = True
        Me.lblIntensity.Text = "Intensity"
        '
        'nudIntensity
        '
        Me.nudIntensity.Location = New System.Drawing.Point(110, 100)
        Me.nudIntensity.Size = New System.Drawing.Size(80, 20)
        Me.nudIntensity.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        '
        'lblMaxIntensity
        '
        Me.lblMaxIntensity.Location = New System.Drawing.Point(220, 102)
        Me.lblMaxIntensity.AutoSize = True
        Me.lblMaxIntensity.Text = "Max intensity"
        '
        'nudMaxIntensity
        '
        Me.nudMaxIntensity.Location = New System.Drawing.Point(330, 100)
        Me.nudMaxIntensity.Size = New System.Drawing.Size(80, 20)
        Me.nudMaxIntensity.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        '
        'lblMode
        '
        Me.lblMode.Location = New System.Drawing.Point(12, 132)
        Me.lblMode.AutoSize = True
        Me.lblMode.Text = "Mode"
        '
        'cboMode
        '
        Me.cboMode.Location = New System.Drawing.Point(110, 130)
        Me.cboMode.Size = New System.Drawing.Size(80, 21)
        Me.cboMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMode.Items.AddRange(New Object() {"DIGITAL", "ANALOG", "STROBE"})
        '
        'lblOntime
        '
        Me.lblOntime.Location = New System.Drawing.Point(220, 132)
        Me.lblOntime.AutoSize = True
        Me.lblOntime.Text = "Crosshair on-time"
        '
        'nudOntime
        '
        Me.nudOntime.Location = New System.Drawing.Point(330, 130)
        Me.nudOntime.Size = New System.Drawing.Size(80, 20)
        Me.nudOntime.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'lblDelay
        '
        Me.lblDelay.Location = New System.Drawing.Point(12, 162)
        Me.lblDelay.AutoSize = True
        Me.lblDelay.Text = "Strobe delay"
        '
        'nudDelay
        '
        Me.nudDelay.Location = New System.Drawing.Point(110, 160)
        Me.nudDelay.Size = New System.Drawing.Size(80, 20)
        Me.nudDelay.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'lblDuration
        '
        Me.lblDuration.Location = New System.Drawing.Point(220, 162)
        Me.lblDuration.AutoSize = True
        Me.lblDuration.Text = "Strobe duration"
        '
        'nudDuration
        '
        Me.nudDuration.Location = New System.Drawing.Point(330, 160)
        Me.nudDuration.Size = New System.Drawing.Size(80, 20)
        Me.nudDuration.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'btnStrobeSet
        '
        Me.btnStrobeSet.Location = New System.Drawing.Point(110, 190)
        Me.btnStrobeSet.Size = New System.Drawing.Size(80, 23)
        Me.btnStrobeSet.Text = "Set strobe"
        '
        'btnTrigger
        '
        Me.btnTrigger.Location = New System.Drawing.Point(220, 190)
        Me.btnTrigger.Size = New System.Drawing.Size(100, 23)
        Me.btnTrigger.Text = "Trigger strobe"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(110, 225)
        Me.btnSave.Size = New System.Drawing.Size(80, 23)
        Me.btnSave.Text = "Save"
        '
        'btnRestore
        '
        Me.btnRestore.Location = New System.Drawing.Point(220, 225)
        Me.btnRestore.Size = New System.Drawing.Size(100, 23)
        Me.btnRestore.Text = "Restore"
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 260)
        Me.lblStatus.AutoSize = True
        '
        'frmQD02
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(440, 290)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.chkPower)
        Me.Controls.Add(Me.chkCrosshair)
        Me.Controls.Add(Me.chkMonitorTemp)
        Me.Controls.Add(Me.chkQ1)
        Me.Controls.Add(Me.chkQ2)
        Me.Controls.Add(Me.chkQ3)
        Me.Controls.Add(Me.chkQ4)
        Me.Controls.Add(Me.lblIntensity)
        Me.Controls.Add(Me.nudIntensity)
        Me.Controls.Add(Me.lblMaxIntensity)
        Me.Controls.Add(Me.nudMaxIntensity)
        Me.Controls.Add(Me.lblMode)
        Me.Controls.Add(Me.cboMode)
        Me.Controls.Add(Me.lblOntime)
        Me.Controls.Add(Me.nudOntime)
        Me.Controls.Add(Me.lblDelay)
        Me.Controls.Add(Me.nudDelay)
        Me.Controls.Add(Me.lblDuration)
        Me.Controls.Add(Me.nudDuration)
        Me.Controls.Add(Me.btnStrobeSet)
        Me.Controls.Add(Me.btnTrigger)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnRestore)
        Me.Controls.Add(Me.lblStatus)
        Me.MaximizeBox = False
        Me.Name = "frmQD02"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents chkPower As System.Windows.Forms.CheckBox
    Friend WithEvents chkCrosshair As System.Windows.Forms.CheckBox
    Friend WithEvents chkMonitorTemp As System.Windows.Forms.CheckBox
    Friend WithEvents chkQ1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkQ2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkQ3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkQ4 As System.Windows.Forms.CheckBox
    Friend WithEvents lblIntensity As System.Windows.Forms.Label
    Friend WithEvents nudIntensity As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxIntensity As System.Windows.Forms.Label
    Friend WithEvents nudMaxIntensity As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents cboMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblOntime As System.Windows.Forms.Label
    Friend WithEvents nudOntime As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDelay As System.Windows.Forms.Label
    Friend WithEvents nudDelay As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDuration As System.Windows.Forms.Label
    Friend WithEvents nudDuration As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnStrobeSet As System.Windows.Forms.Button
    Friend WithEvents btnTrigger As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label

End Class
