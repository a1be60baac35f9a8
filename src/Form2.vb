' The control window: each command's button and the values Module1 decodes from its reply.
Public Class Form2
    Inherits Form
    ''' <summary>
    ''' Each Form2 instance owns its own port object, and closing the window closes the port.
    ''' </summary>
    Friend SerialPort1 As New IO.Ports.SerialPort
    Friend WithEvents Rpt As New CheckBox With {.Text = "Report log"}
    Friend TextBoxResp As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical}
    Friend Dat01, Dat02, Dat03, Dat04, Dat05, Dat06, Dat07, Dat08, Dat09, SwLabel, BandLabel, BucAdd2, dtFreq As New Label
    Friend almFan, almFanLife, FanStatus, dtFanlife, almPS, dtPS, almTmp, dtTemp, almPM, dtPM As New Label
    Friend Talm00, Talm01, Talm02, Talm03, Talm04, Talm05, Talm06, Talm07, Talm08, Talm09, Talm10, Talm11, Talm12, Talm13, Talm14, Talm15 As New Label
    Friend BucAdd0, BucAdd1, IdAtt, dtAtt, IdPS, IdTemp As New TextBox
    Friend IdPM As New ComboBox
    ''' <summary>
    ''' Every button made by Cmd is listed here, so Cmd_Click can disable them all while a frame is
    ''' outstanding and WakeButton can enable them again.
    ''' </summary>
    Private Commands As New List(Of Button)
    ''' <summary>
    ''' For each layout column 0 to 3, this holds the bottom edge of the last group placed there, so
    ''' the next group stacks below it. Every column starts at 0.
    ''' </summary>
    Private Tops(3) As Integer

    Public Sub New()
        Text = "BUC"
        ClientSize = New Size(1130, 620)
        IdPM.Items.AddRange(New String() {"Forward", "Reverse"})
        ' Items fill cells in order, two to a row, and a string becomes a caption Label. A button
        ' or control without a caption just takes the next cell, so captions and controls need not
        ' alternate.
        Group(0, "Status", "Addr", Dat01, "Power", Dat02, "Tsens", Dat03, "Talarm", Dat04, "LoStat", Dat05, "Chksum", Dat06,
              "MuteCtr", Dat07, "PowCls", Dat08, "SVer", Dat09, Cmd("Status", 0), SwLabel, Cmd("Mute On", 1), Cmd("Mute Off", 1),
              Cmd("Reset", 6), Cmd("Legacy Status", 16), Rpt)
        Group(1, "Address", "Target", BucAdd0, "New address", BucAdd1, Cmd("Set Address", 2), Cmd("Read Address", 12),
              "Address", BucAdd2, Cmd("Band", 13), BandLabel, Cmd("Universal", 14), Cmd("Standard", 15))
        Group(1, "Frequency (MHz)", Cmd("Frequency", 3), dtFreq)
        Group(1, "Attenuation", "Attenuator", IdAtt, "dB", dtAtt, Cmd("Read Attenuation", 4), Cmd("Set Attenuation", 5))
        Group(2, "Fan", "Fan", almFan, "Fan life", almFanLife, "Status", FanStatus, "Hours", dtFanlife, Cmd("Fan", 7))
        Group(2, "Power Supply", "Supply", IdPS, "Alarm", almPS, "Volts", dtPS, Cmd("Power Supply", 8))
        Group(2, "Temperature", "Sensor", IdTemp, "Alarm", almTmp, "Degrees", dtTemp, Cmd("Temperature", 9))
        Group(2, "Power Monitor", "Direction", IdPM, "Alarm", almPM, "Power", dtPM, Cmd("Power Monitor", 10))
        Group(3, "Alarms", "Alarm 0", Talm00, "Alarm 1", Talm01, "Alarm 2", Talm02, "Alarm 3", Talm03, "Alarm 4", Talm04,
              "Alarm 5", Talm05, "Alarm 6", Talm06, "Alarm 7", Talm07, "Alarm 8", Talm08, "Alarm 9", Talm09, "Alarm 10", Talm10,
              "Alarm 11", Talm11, "Alarm 12", Talm12, "Alarm 13", Talm13, "Alarm 14", Talm14, "Alarm 15", Talm15, Cmd("Alarms", 11))
        ' Column 3 ends at 10 + 240*3 + 230 = 960, so the reply box starts just to its right.
        TextBoxResp.SetBounds(970, 16, 150, 590)
        Controls.Add(TextBoxResp)
    End Sub

    ' Puts a group of captions (or buttons) and their controls, two a row, below the last group of its column.
    Private Sub Group(ByVal col As Integer, ByVal title As String, ByVal ParamArray items() As Object)
        ' The left edge is 10 + 240*col; for example, column 2 starts at x = 490.
        Dim g As New GroupBox With {.Text = title, .Location = New Point(10 + 240 * col, Tops(col) + 10), .Width = 230}
        For i = 0 To items.Length - 1
            ' A string becomes a new Label. Any other item is used as a Control as it stands.
            Dim c As Control = If(TypeOf items(i) Is String, New Label With {.Text = items(i)}, items(i))
            ' Item i goes to cell column i Mod 2 and row i \ 2. For example, item 4 lands at (6,
            ' 72).
            c.SetBounds(6 + 110 * (i Mod 2), 20 + 26 * (i \ 2), 104, 22)
            g.Controls.Add(c)
        Next
        ' The height covers ceiling(n/2) rows plus margins: 5 items make 3 rows, giving 28 + 78 =
        ' 106.
        g.Height = 28 + 26 * ((items.Length + 1) \ 2)
        ' This is read after Height is set, so the next group in the column starts below the whole
        ' box.
        Tops(col) = g.Bottom
        Controls.Add(g)
    End Sub

    Private Function Cmd(ByVal caption As String, ByVal id As Integer) As Button
        ' Tag holds the command id that becomes the CC byte. Buttons can share an id, as Mute On
        ' and Mute Off share 1.
        Cmd = New Button With {.Text = caption, .Tag = id}
        AddHandler Cmd.Click, AddressOf Cmd_Click
        Commands.Add(Cmd)
    End Function

    ' Sends "AA CC P1 P2 P3 P4": the target address, the command and its parameters.
    Private Sub Cmd_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim p() As String = {"00", "00", "00", "00"}
        ' sender is an Object, so Tag and Text are read through late binding.
        IdCmd = sender.Tag
        Select Case IdCmd
            Case 1 : If sender.Text = "Mute Off" Then p(0) = "01"
            Case 2 : p(0) = BucAdd1.Text
            Case 4 : p(0) = IdAtt.Text
            Case 5
                ' Each digit is sent as its own byte, and a(2), the point, is skipped. For
                ' example, "12.5" gives 01 02 05, "7.5" formats as "07.5" and gives 00 07 05, and
                ' empty text gives Val 0, so 00 00 00.
                Dim a As String = Format(Val(dtAtt.Text), "00.0")
                p = {IdAtt.Text, "0" & a(0), "0" & a(1), "0" & a(3)}
            Case 8 : p(0) = IdPS.Text
            Case 9 : p(0) = IdTemp.Text
            Case 10 : If IdPM.Text = "Reverse" Then p(0) = "01"
        End Select
        ' The buttons stay disabled until WakeButton is called.
        For Each b In Commands : b.Enabled = False : Next
        ' IdCmd is sent in hex. For example, Status to address 01 sends "01 00 00 00 00 00", and
        ' Legacy Status (16) sends CC "10".
        SendCom(BucAdd0.Text & " " & IdCmd.ToString("X2") & " " & Join(p))
    End Sub

    Public Sub WakeButton()
        For Each b In Commands : b.Enabled = True : Next
    End Sub

    Private Sub Form2_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' This runs however the window closes, including Form1's Disconnect.
        SerialPort1.Close()
    End Sub

    Private Sub Rpt_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Rpt.CheckedChanged
        ' StartLog runs only when the box becomes checked; clearing it calls nothing here.
        If Rpt.Checked Then StartLog()
    End Sub
End Class
