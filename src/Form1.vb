' The connect window: Module1 opens the port named in ComboBox1.
Public Class Form1
    Inherits Form
    Friend ComboBox1 As New ComboBox With {.Location = New Point(12, 12), .Width = 200}
    Friend CheckBox1 As New CheckBox With {.Text = "No handshake", .Checked = True, .Location = New Point(12, 42), .Width = 200}
    Friend CheckBox2 As New CheckBox With {.Text = "Short replies (1-3, 16)", .Checked = True, .Location = New Point(12, 66), .Width = 200}
    Friend WithEvents Button1 As New Button With {.Text = "Connect", .Location = New Point(12, 96)}
    Friend WithEvents Button2 As New Button With {.Text = "Disconnect", .Location = New Point(110, 96)}

    ''' <summary>
    ''' ComboBox1 is filled from SerialPort.GetPortNames only once, when the window is built, so a
    ''' port that appears later is not listed; a path can still be typed into its text, as the tests
    ''' do.
    ''' </summary>
    Public Sub New()
        Text = "BUC Connect"
        ClientSize = New Size(224, 132)
        ComboBox1.Items.AddRange(IO.Ports.SerialPort.GetPortNames())
        Controls.AddRange(New Control() {ComboBox1, CheckBox1, CheckBox2, Button1, Button2})
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ' Both modes are stored before MyCon runs. In the tests, clearing CheckBox1 gives a
        ' RequestToSend handshake, and clearing CheckBox2 changes how replies are decoded.
        IFmode = CheckBox1.Checked
        IFmode2 = CheckBox2.Checked
        ' Form2 is shown only when MyCon returns True, so a port that fails to open leaves it
        ' hidden.
        If MyCon Then Form2.Show()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        ' Form2 is closed only when MyDisCon returns True.
        If MyDisCon Then Form2.Close()
    End Sub
End Class
