' Form2's commands against the stand-in BUC.
Partial Public Class BucTests
    ''' <summary>
    ''' The shared instance is read on each use, so the property returns the one the test
    ''' constructor just replaced.
    ''' </summary>
    Private ReadOnly Property Device As Buc.Buc
        Get
            Return Buc.Buc.Device
        End Get
    End Property

    <Fact>
    Public Sub MuteOffAndOn()
        Dim f2 = Connect()
        Press("Mute Off")
        ' After Mute Off, the device answers with the parameter byte 01, and Dat07 shows "1".
        Assert.Equal("1", f2.Dat07.Text)
        Press("Status")
        Assert.Equal("Transmit On", f2.SwLabel.Text)
        Press("Mute On")
        Assert.Equal("0", f2.Dat07.Text)
        Assert.True(Device.Muted)
    End Sub

    <Fact>
    Public Sub SetAddressThenTheOldOneGetsNoAnswer()
        Dim f2 = Connect()
        f2.BucAdd1.Text = "02"
        ' The device changes its address before it replies. The Status that follows still targets
        ' 01, which the device now ignores, so only the timeout text appears.
        Press("Set Address", "Status")
        Assert.Equal(2, Device.Address)
        Assert.Equal("Ack Timeout!", f2.TextBoxResp.Text)
        f2.BucAdd0.Text = "02"
        Press("Status")
        Assert.Equal("02", f2.Dat01.Text)
    End Sub

    <Fact>
    Public Sub Frequency()
        Dim f2 = Connect()
        Press("Frequency")
        ' 13750 travels as two bytes, 0x35 and 0xB6, and is rebuilt into dtFreq in the default
        ' short-reply mode.
        Assert.Equal("13750", f2.dtFreq.Text)
    End Sub

    <Fact>
    Public Sub ReadAndSetAttenuation()
        Dim f2 = Connect()
        Press("Read Attenuation")
        ' Attenuator 1 starts as tens 0, units 5, tenths 0, which reads back as "5".
        Assert.Equal("5", f2.dtAtt.Text)
        f2.dtAtt.Text = "12.5"
        Press("Set Attenuation")
        Assert.Equal(New Byte() {1, 2, 5}, Device.Att(1))
        ' The box is cleared so that the "12.5" checked next can only come from the reply.
        f2.dtAtt.Text = ""
        Press("Read Attenuation")
        Assert.Equal("12.5", f2.dtAtt.Text)
        f2.IdAtt.Text = "03"
        Press("Set Attenuation")
        ' Attenuator 3 is not in the device's table. The device puts &HAA in the tens byte instead
        ' of digits, and the form shows "0".
        Assert.Equal("0", f2.dtAtt.Text)
    End Sub

    <Fact>
    Public Sub ResetRestoresMuteAndAttenuation()
        Dim f2 = Connect()
        f2.dtAtt.Text = "7.5"
        ' Reset (id 6) puts Muted, Att and Band back to a fresh device's values but keeps its
        ' address, so the reply to Reset still reports 01.
        Press("Mute Off", "Set Attenuation", "Standard", "Reset")
        Assert.True(Device.Muted)
        Assert.Equal(New Byte() {0, 5, 0}, Device.Att(1))
        Assert.Equal(0, Device.Band)
        Assert.Equal("01", f2.Dat01.Text)
    End Sub

    <Fact>
    Public Sub FanShowsAlarmInRed()
        ' This is set after the test constructor made a new Device and before connecting; fan flag
        ' 1 decodes as Fail and STOP.
        Device.FanFlags = 1
        Dim f2 = Connect()
        Press("Fan")
        Assert.Equal({"Fail", "Normal", "STOP", "12345"}, {f2.almFan.Text, f2.almFanLife.Text, f2.FanStatus.Text, f2.dtFanlife.Text})
        Assert.Equal(Drawing.Color.Red, f2.almFan.ForeColor)
    End Sub

    <Fact>
    Public Sub PowerSupplyOverLimit()
        ' Supply 2 gets alarm 2 (over) and 12.50 V stored as hundredths.
        Device.Supply(2) = {2, 1250}
        Dim f2 = Connect()
        f2.IdPS.Text = "02"
        Press("Power Supply")
        Assert.Equal({"2", "OverLimit", "12.5"}, {f2.IdPS.Text, f2.almPS.Text, f2.dtPS.Text})
    End Sub

    <Fact>
    Public Sub TemperatureBelowZero()
        ' The device sends -5 And 255 = 251, and the expected "-5" means the form reads that byte
        ' as signed.
        Device.Sensor(2) = {1, -5}
        Dim f2 = Connect()
        f2.IdTemp.Text = "02"
        Press("Temperature")
        Assert.Equal({"2", "Fail", "-5"}, {f2.IdTemp.Text, f2.almTmp.Text, f2.dtTemp.Text})
    End Sub

    <Fact>
    Public Sub ReversePower()
        Dim f2 = Connect()
        f2.IdPM.Text = "Reverse"
        Press("Power Monitor")
        ' The reverse monitor holds 12 hundredths, shown as "0.12".
        Assert.Equal({"Reverse", "Normal", "0.12"}, {f2.IdPM.Text, f2.almPM.Text, f2.dtPM.Text})
    End Sub

    <Fact>
    Public Sub Alarms()
        ' Bits 5 and 15 are set; the device sends the low byte 0x20 first, then the high byte
        ' 0x80.
        Device.Alarms = &H8020
        Dim f2 = Connect()
        Press("Alarms")
        Assert.Equal({"Normal", "OutOfRange", "Fail"}, {f2.Talm00.Text, f2.Talm05.Text, f2.Talm14.Text})
    End Sub

    <Fact>
    Public Sub ReadAddress()
        Dim f2 = Connect()
        Press("Read Address")
        Assert.Equal("01", f2.BucAdd2.Text)
    End Sub

    <Fact>
    Public Sub BandSetAndRead()
        Dim f2 = Connect()
        ' Standard is id 15, which sets Band to 15 - 14 = 1; Universal (14) sets it back to 0.
        Press("Standard")
        Assert.Equal(1, Device.Band)
        Press("Band")
        Assert.Equal("Standard", f2.BandLabel.Text)
        Press("Universal")
        Assert.Equal("Universal", f2.BandLabel.Text)
    End Sub

    <Fact>
    Public Sub LegacyStatusShowsOnlyTheBytes()
        Dim f2 = Connect()
        Press("Legacy Status")
        Assert.StartsWith("10" & vbCrLf & "00", f2.TextBoxResp.Text)
        ' Legacy Status only lists the reply bytes in TextBoxResp and leaves the status labels
        ' empty.
        Assert.Equal("", f2.Dat01.Text)
    End Sub
End Class
