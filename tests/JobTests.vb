''' <summary>
''' The jobs, through the program's forms and classes as it joins them, on the driver stand-in in
''' stubs/. The stand-in keeps each ringlight's state for the whole run, so each test uses
''' addresses of its own.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with this value unless it
    ''' sets its own. As the enumeration test shows, the variable's value is the mask enumeration
    ''' returns, and 255 has bits 0 to 7 set, covering every address these tests open.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("QD02_DEVICES", "255")
    End Sub

    ''' <summary>
    ''' Runs the message loop until the condition holds or ten seconds pass, so queued handlers get
    ''' to run. A timeout returns silently, so callers must assert afterwards.
    ''' </summary>
    Private Shared Sub PumpUntil(ByVal done As Func(Of Boolean))
        Dim limit As DateTime = DateTime.Now.AddSeconds(10)
        While Not done() AndAlso DateTime.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ' Opens the device window as frmDeviceSelect does, and waits for its first notification.
    Private Shared Function OpenWindow(ByVal logaddr As Integer) As frmQD02
        Dim f As New frmQD02(logaddr)
        f.Show()
        ' NotificationHandler writes this label on every notification, so a non-empty label means
        ' the first one has arrived.
        PumpUntil(Function() f.lblStatus.Text <> "")
        Return f
    End Function

    Private Shared Function DeviceWindow(ByVal selection As frmDeviceSelect) As frmQD02
        ' Single throws unless exactly one device window is open, so every test must close the
        ' windows it opens.
        PumpUntil(Function() selection.IsDisposed)
        Assert.True(selection.IsDisposed)
        Return Application.OpenForms.OfType(Of frmQD02)().Single()
    End Function

    <Fact>
    Public Sub SelectionEnablesThePresentAddressesAndOpensTheChosenOne()
        Environment.SetEnvironmentVariable("QD02_DEVICES", "5")
        Dim selection As New frmDeviceSelect()
        selection.Show()
        ' Button n stands for address n, so mask 5 (bits 0 and 2) enables buttons 0 and 2 only.
        Dim buttons As RadioButton() = selection.Controls(0).Controls.OfType(Of RadioButton)().ToArray()
        Assert.Equal({True, False, True, False, False, False, False, False}, buttons.Select(Function(b) b.Enabled))
        buttons(2).Checked = True
        ' The selection window closes once the click has been handled, not under it.
        Assert.False(selection.IsDisposed)
        Dim f As frmQD02 = DeviceWindow(selection)
        Assert.Equal("QD02 Device 2", f.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub OneRinglightOpensItsWindowAtOnce()
        ' Mask 8 has only bit 3 set, so the window for address 3 opens without a choice being
        ' made.
        Environment.SetEnvironmentVariable("QD02_DEVICES", "8")
        Dim selection As New frmDeviceSelect()
        selection.Show()
        Dim f As frmQD02 = DeviceWindow(selection)
        Assert.Equal("QD02 Device 3", f.Text)
        f.Close()
    End Sub

    <Theory>
    <InlineData("5", 5, Nothing)>
    <InlineData("0", 0, "Device not found")>
    <InlineData("-7", 0, "Device could not be opened")>
    Public Sub EnumerationPassesTheMaskOnAndReportsFailures(ByVal devices As String, ByVal mask As Integer, ByVal message As String)
        Environment.SetEnvironmentVariable("QD02_DEVICES", devices)
        Dim sys As New QD02System()
        Dim reported As String = Nothing
        AddHandler sys.SystemError, Sub(code, text) reported = text
        Assert.Equal(mask, sys.EnumerateRinglights())
        Assert.Equal(message, reported)
    End Sub

    <Theory>
    <InlineData(-6, "Invalid function argument")>
    <InlineData(-99, "Unknown error")>
    <InlineData(0, "")>
    Public Sub ErrStringNamesTheListedCodes(ByVal code As Integer, ByVal text As String)
        Assert.Equal(text, QD02Api.ErrString(code))
    End Sub

    <Fact>
    Public Sub DeviceWindowShowsTheVersionsAndTheReportedState()
        Dim f As frmQD02 = OpenWindow(1)
        Assert.Equal("API 1.0.1    Firmware 2.3.0    Hardware rev B", f.lblVersion.Text)
        Assert.Equal("DIGITAL", f.cboMode.Text)
        Assert.StartsWith("Events: SOFT", f.lblStatus.Text)
        f.Close()
    End Sub

    ' A new window for the same address shows what the device kept.
    <Fact>
    Public Sub SettingsReachTheDeviceAndComeBackInItsNotifications()
        Dim f As frmQD02 = OpenWindow(4)
        f.chkPower.Checked = True
        ' The maximum goes up first because an intensity above it is refused, as a later test
        ' shows for 150 over 100.
        f.nudMaxIntensity.Value = 200
        f.nudIntensity.Value = 150
        f.chkQ2.Checked = False
        ' Index 2 is STROBE in the list's order.
        f.cboMode.SelectedIndex = 2
        f.chkCrosshair.Checked = True
        f.nudOntime.Value = 1234
        f.nudDelay.Value = 10
        f.nudDuration.Value = 20
        ' Delay and duration reach the device only through this click, not when their values
        ' change.
        f.btnStrobeSet.PerformClick()
        f.Close()
        ' The new window learns every value from the device's first notification, not from the
        ' closed form.
        f = OpenWindow(4)
        Assert.Equal({True, True, False, True, True}, {f.chkPower.Checked, f.chkQ1.Checked, f.chkQ2.Checked, f.chkQ3.Checked, f.chkCrosshair.Checked})
        Assert.Equal({150D, 200D, 1234D, 10D, 20D}, {f.nudIntensity.Value, f.nudMaxIntensity.Value, f.nudOntime.Value, f.nudDelay.Value, f.nudDuration.Value})
        Assert.Equal("STROBE", f.cboMode.Text)
        f.btnTrigger.PerformClick()
        ' Only a notification carrying the strobe event makes the label start this way.
        PumpUntil(Function() f.lblStatus.Text.StartsWith("Events: STROBE"))
        Assert.StartsWith("Events: STROBE    Status: POWER", f.lblStatus.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub TemperaturesAreShownAsTheyArrive()
        Dim f As frmQD02 = OpenWindow(5)
        f.chkPower.Checked = True
        f.chkQ1.Checked = False
        ' Temperature notifications leave the controls alone and only rewrite the status label.
        f.chkMonitorTemp.Checked = True
        PumpUntil(Function() f.lblStatus.Text.StartsWith("Events: TEMP"))
        Assert.Equal("Events: TEMP    Status: POWER    Temperatures: 25, 33, 33, 33 °C", f.lblStatus.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub RestoreGivesBackWhatWasSaved()
        Dim f As frmQD02 = OpenWindow(0)
        f.nudIntensity.Value = 50
        f.btnSave.PerformClick()
        f.nudIntensity.Value = 60
        ' The device, not just the form, must return to 50, because the reopened window reads it
        ' back.
        f.btnRestore.PerformClick()
        f.Close()
        f = OpenWindow(0)
        Assert.Equal(50D, f.nudIntensity.Value)
        f.Close()
    End Sub

    <Fact>
    Public Sub AnIntensityAboveTheMaximumIsRefused()
        ' Open takes a form, as frmQD02 passes itself, so a bare shown form lets the device be
        ' driven without the device window.
        Dim context As New Form()
        context.Show()
        Dim dev As New QD02Device(6)
        Dim reported As New List(Of String)
        AddHandler dev.DeviceError, Sub(code, text) reported.Add(text)
        dev.Open(context)
        dev.MaxIntensity = 100
        ' Exactly one error is expected, so setting the maximum to 100 must succeed and only this
        ' call fails.
        dev.Intensity = 150
        dev.Close()
        context.Close()
        Assert.Equal({"Invalid function argument"}, reported)
    End Sub

    <Fact>
    Public Sub ClosingTheWindowClosesTheDevice()
        OpenWindow(7).Close()
        ' A fresh object for address 7 that was never opened reports the failure through
        ' DeviceError.
        Dim dev As New QD02Device(7)
        Dim reported As New List(Of String)
        AddHandler dev.DeviceError, Sub(code, text) reported.Add(text)
        dev.TriggerStrobe()
        Assert.Equal({"Device is not open"}, reported)
    End Sub
End Class
