' The report log, the reply timeout and Form1's interface modes.
Partial Public Class BucTests
    <Fact>
    Public Sub ReportLogWritesHeaderThenARowPerReply()
        ' The file is written under the Desktop folder that Line set up.
        Dim csv = Line.Desktop & "/Status.csv"
        IO.File.Delete(csv)
        Dim f2 = Connect()
        f2.Rpt.Checked = True
        Press("Status")
        f2.BucAdd0.Text = "05"
        Press("Frequency")
        Dim rows = IO.File.ReadAllLines(csv)
        Assert.Equal("Addr,Power,Tsens,Talarm,LoStat,Chksum,MuteCtr,PowCls,SVer,Date,Time", rows(0))
        Assert.StartsWith("01,0,42,Normal,Normal,Normal,Mute On,10W,3,", rows(1))
        ' The Frequency frame to address 05 gets no answer, so the log's second row records a
        ' timeout instead of values.
        Assert.StartsWith("Response Timeout.Command Id= 4,", rows(2))
    End Sub

    <Fact>
    Public Sub UnansweredFrameTimesOut()
        Dim f2 = Connect()
        f2.BucAdd0.Text = "05"
        Dim t = Stopwatch.StartNew()
        Press("Status")
        ' The wait for an unanswered frame must last between 400 and 3000 ms.
        Assert.InRange(t.ElapsedMilliseconds, 400, 3000)
        Assert.Equal("Ack Timeout!", f2.TextBoxResp.Text)
        f2.BucAdd0.Text = "01"
        ' A timeout must leave the buttons usable, and this answered command proves it.
        Press("Read Address")
        Assert.Equal("01", f2.BucAdd2.Text)
    End Sub

    <Fact>
    Public Sub CommandInRtsHandshakeMode()
        Dim f1 = NewForm1()
        f1.CheckBox1.Checked = False
        Dim f2 = Connect(f1)
        ' In RTS mode the device skips the 00 bytes sent before a frame, so the Status reply still
        ' arrives.
        Assert.Equal(IO.Ports.Handshake.RequestToSend, f2.SerialPort1.Handshake)
        Press("Status")
        Assert.Equal("01", f2.Dat01.Text)
    End Sub

    <Fact>
    Public Sub FullDecodingOfAFrequencyReply()
        Dim f1 = NewForm1()
        f1.CheckBox2.Checked = False
        Dim f2 = Connect(f1)
        Press("Frequency")
        ' With CheckBox2 cleared, the frequency reply is decoded into Dat02 as "137.5" instead of
        ' into dtFreq.
        Assert.Equal("137.5", f2.Dat02.Text)
        Assert.Equal("", f2.dtFreq.Text)
    End Sub
End Class
