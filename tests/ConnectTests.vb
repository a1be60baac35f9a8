' One serial line for all tests: a pseudo-terminal pair (socat) with the stand-in BUC on one end.
Public Class Line
    Implements IDisposable
    ''' <summary>
    ''' The process id keeps each test run's links apart.
    ''' </summary>
    Public Shared ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "buc-tests" & Process.GetCurrentProcess().Id)
    Public Shared ReadOnly Port As String = Dir & "/pc", Desktop As String = Dir & "/Desktop"
    Private ReadOnly Socat As Process

    Public Sub New()
        IO.Directory.CreateDirectory(Desktop)
        ' Points the desktop folder at the temp directory, where LogTests expects Status.csv to be
        ' written.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Desktop)
        ' socat links two raw pseudo-terminals: Dir/buc is the device's end and Dir/pc is the
        ' program's port.
        Socat = Process.Start("socat", "pty,raw,echo=0,link=" & Dir & "/buc pty,raw,echo=0,link=" & Port)
        ' Polls every 20 ms until socat has created the program-side link.
        Do Until IO.File.Exists(Port) : Threading.Thread.Sleep(20) : Loop
        ' A background thread does not keep the test process alive, and Run returns once a read
        ' hits end of stream.
        Dim t As New Threading.Thread(Sub() Buc.Buc.Run(Dir & "/buc")) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Socat.Kill()
        IO.Directory.Delete(Dir, True)
    End Sub
End Class

' The tests of a class run one after another; the partial files are one class.
Partial Public Class BucTests
    Implements IClassFixture(Of Line)

    ''' <summary>
    ''' The Line fixture is built once for the class, but the constructor runs for each test, so
    ''' every test starts with a fresh device.
    ''' </summary>
    Public Sub New(ByVal line As Line)
        Buc.Buc.Device = New Buc.Buc
    End Sub

    ' A new Form1 on this test's thread (default instances are per thread), the port typed in.
    Private Function NewForm1() As Form1
        ' Clearing the default instances makes the next access build new forms, so no state
        ' carries over from the previous test.
        App.Forms.Form2 = Nothing
        App.Forms.Form1 = Nothing
        App.Forms.Form1.Show()
        App.Forms.Form1.ComboBox1.Text = Line.Port
        Return App.Forms.Form1
    End Function

    Private Function Connect(Optional ByVal f As Form1 = Nothing) As Form2
        If f Is Nothing Then f = NewForm1()
        ' Connect returns App.Forms.Form2, which Button1 shows only if MyCon succeeded.
        f.Button1.PerformClick()
        Return App.Forms.Form2
    End Function

    ' Clicks Form2's command buttons in turn.
    Private Sub Press(ByVal ParamArray captions() As String)
        For Each caption In captions
            ' Only controls inside the form's direct children are searched, which is where Group
            ' puts its buttons. Every button whose caption matches is clicked.
            For Each g As Control In App.Forms.Form2.Controls
                For Each b In g.Controls.OfType(Of Button)().Where(Function(x) x.Text = caption)
                    b.PerformClick()
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub ConnectOpensForm2WithDefaults()
        Dim f2 = Connect()
        Assert.True(f2.Visible)
        Assert.True(f2.SerialPort1.IsOpen)
        Assert.Equal({"01", "01", "01", "Forward", "01", "01"}, {f2.BucAdd0.Text, f2.BucAdd1.Text, f2.IdAtt.Text, f2.IdPM.Text, f2.IdPS.Text, f2.IdTemp.Text})
        ' Connecting again, or closing Form2's window, lets go of the open port.
        Dim old = f2.SerialPort1
        ' Pressing Connect again while connected must release the port the first connection
        ' opened.
        App.Forms.Form1.Button1.PerformClick()
        Assert.False(old.IsOpen)
        f2.Close()
        Assert.False(f2.SerialPort1.IsOpen)
    End Sub

    <Fact>
    Public Sub PortThatCannotOpenLeavesMyConFalse()
        Dim f1 = NewForm1()
        ' Both an empty name and a path that does not exist must make MyCon return False.
        For Each name In {"", Line.Dir & "/none"}
            f1.ComboBox1.Text = name
            Assert.False(Module1.MyCon)
        Next
        f1.Button1.PerformClick()
        Assert.False(App.Forms.Form2.Visible)
    End Sub

    <Fact>
    Public Sub DisconnectClosesPortAndForm2()
        Dim f2 = Connect()
        App.Forms.Form1.Button2.PerformClick()
        Assert.False(f2.SerialPort1.IsOpen)
        Assert.False(f2.Visible)
    End Sub

    <Fact>
    Public Sub StatusShowsTheBucsState()
        Buc.Buc.Device.Muted = False
        Dim f2 = Connect()
        Press("Status")
        ' 3350 hundredths shows as "33.5", and power class 5 shows as "10W".
        Assert.Equal({"01", "33.5", "42", "Normal", "Normal", "Normal", "Mute Off", "10W", "3"},
                     {f2.Dat01.Text, f2.Dat02.Text, f2.Dat03.Text, f2.Dat04.Text, f2.Dat05.Text, f2.Dat06.Text, f2.Dat07.Text, f2.Dat08.Text, f2.Dat09.Text})
        Assert.Equal("Transmit On", f2.SwLabel.Text)
        ' The bytes appear in hex, each followed by CRLF. 0x10 is address 1 shifted left 4, 0D16
        ' is 3350, and 58 is 8 (unmuted) Or 0x50. The checksum byte is not listed.
        Assert.Equal(Join({"10", "0D", "16", "2A", "58", "30", ""}, vbCrLf), f2.TextBoxResp.Text)
    End Sub
End Class
