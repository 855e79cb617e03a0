''' <summary>
''' The window for one ringlight: each control sends its setting to the device when the user
''' changes it, and shows the setting the device reports back in its notifications.
''' </summary>
Public Class frmQD02
    Private WithEvents dev As QD02Device

    ' Set while a notification fills the controls, so that they send nothing back to the device.
    Private updating As Boolean

    Public Sub New(ByVal logaddr As Integer)
        InitializeComponent()
        dev = New QD02Device(logaddr)
        Me.Text = "QD02 Device " & logaddr
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Opening asks the device for a notification, which fills the controls.
        dev.Open(Me)
        lblVersion.Text = "API " & QD02Api.GetApiVersionString() & "    Firmware " & dev.FirmwareVersion & _
            "    Hardware rev " & dev.HardwareRev
    End Sub

    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        dev.Close()
    End Sub

    ' Receive a Device Error event: put up a message box with the error message. The window stays open.
    Private Sub ErrorHandler(ByVal ErrCode As Integer, ByVal ErrMsg As String) Handles dev.DeviceError
        MsgBox(ErrMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "QD02 Error")
    End Sub

    Private Sub NotificationHandler(ByVal n As QD02Device.NOTIFICATION) Handles dev.ReceivedNotification
        ' A temperature notification leaves the controls alone, so that it does not undo strobe
        ' values that are still being typed.
        If n.EventFlags <> QD02Device.EVENT_FLAGS.TEMP Then
            updating = True
            chkPower.Checked = (n.StatusFlags And QD02Device.STATUS.POWER) <> 0
            nudIntensity.Value = n.Brightness
            chkQ1.Checked = (n.QuadrantEnables And 1) <> 0
            chkQ2.Checked = (n.QuadrantEnables And 2) <> 0
            chkQ3.Checked = (n.QuadrantEnables And 4) <> 0
            chkQ4.Checked = (n.QuadrantEnables And 8) <> 0
            cboMode.SelectedIndex = n.IlluminationMode
            chkCrosshair.Checked = n.CrosshairEnable <> 0
            nudOntime.Value = n.CrosshairOntime
            nudDelay.Value = n.StrobeDelay
            nudDuration.Value = n.StrobeDuration
            nudMaxIntensity.Value = n.MaxIntensity
            updating = False
        End If
        lblStatus.Text = String.Format("Events: {0}    Status: {1}    Temperatures: {2}, {3}, {4}, {5} °C", _
            n.EventFlags, n.StatusFlags, n.Temperature(0), n.Temperature(1), n.Temperature(2), n.Temperature(3))
    End Sub

    Private Sub chkPower_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPower.CheckedChanged
        If Not updating Then dev.Power = chkPower.Checked
    End Sub

    Private Sub nudIntensity_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudIntensity.ValueChanged
        If Not updating Then dev.Intensity = nudIntensity.Value
    End Sub

    ' Quadrant n is bit n - 1 of the enables.
    Private Sub chkQuadrant_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles chkQ1.CheckedChanged, chkQ2.CheckedChanged, chkQ3.CheckedChanged, chkQ4.CheckedChanged
        If Not updating Then
            dev.Quadrants = If(chkQ1.Checked, 1, 0) Or If(chkQ2.Checked, 2, 0) Or If(chkQ3.Checked, 4, 0) Or If(chkQ4.Checked, 8, 0)
        End If
    End Sub

    ' The list holds the modes in their order: DIGITAL, ANALOG, STROBE.
    Private Sub cboMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboMode.SelectedIndexChanged
        If Not updating Then dev.IlluminationMode = cboMode.SelectedIndex
    End Sub

    Private Sub chkCrosshair_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCrosshair.CheckedChanged
        If Not updating Then dev.Crosshair = chkCrosshair.Checked
    End Sub

    Private Sub nudOntime_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudOntime.ValueChanged
        If Not updating Then dev.CrosshairOntime = nudOntime.Value
    End Sub

    Private Sub nudMaxIntensity_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudMaxIntensity.ValueChanged
        If Not updating Then dev.MaxIntensity = nudMaxIntensity.Value
    End Sub

    Private Sub btnStrobeSet_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStrobeSet.Click
        dev.ConfigStrobe(nudDelay.Value, nudDuration.Value)
    End Sub

    Private Sub btnTrigger_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTrigger.Click
        dev.TriggerStrobe()
    End Sub

    Private Sub chkMonitorTemp_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkMonitorTemp.CheckedChanged
        dev.MonitorTemp(If(chkMonitorTemp.Checked, 1, 0))
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        dev.ConfigSave()
    End Sub

    Private Sub btnRestore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRestore.Click
        dev.ConfigRestore()
    End Sub
End Class
