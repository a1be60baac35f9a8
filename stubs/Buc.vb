' Stand-in for the BUC, a device that is not rebuilt here: it answers the program's frames on
' the far end of a pseudo-terminal pair (socat), computing each reply from the state below.
' Its readings and alarm flags are start values that a test may change.
' Run: mono Buc.exe PATH-OF-ITS-END
Public Class Buc
    Public Shared Device As New Buc
    Public Address As Byte = 1, Muted As Boolean = True, Band As Byte = 0
    Public Power As Integer = 3350, Temp As Integer = 42, Flags As Byte = 0, PowerClass As Byte = 5, Version As Byte = 3
    Public Frequency As Integer = 13750, FanFlags As Byte = &H10, FanHours As Integer = 12345, Alarms As Integer = 0
    ' Attenuator -> tens, units, tenths as last sent.
    Public Att As New Dictionary(Of Byte, Byte()) From {{1, New Byte() {0, 5, 0}}, {2, New Byte() {1, 0, 0}}}
    ' Supply -> alarm (0, 1 under, 2 over), volts x 100; sensor -> alarm, degrees; 0 forward, 1 reverse -> alarm, power x 100.
    Public Supply As New Dictionary(Of Byte, Integer()) From {{1, {0, 2400}}, {2, {0, 1200}}}
    Public Sensor As New Dictionary(Of Byte, Integer()) From {{1, {0, 42}}, {2, {0, 38}}}
    Public Monitor As New Dictionary(Of Byte, Integer()) From {{0, {0, 3350}}, {1, {0, 12}}}

    Public Shared Sub Main(ByVal args() As String)
        Run(args(0))
    End Sub

    ' Reads frames of 7 bytes, skipping 00 bytes between frames (the RTS mode's preamble).
    Public Shared Sub Run(ByVal path As String)
        ' One stream a way: Mono writes a read/write stream's read buffer back to a tty.
        Using i As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1),
              o As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
            Dim f As New List(Of Byte)
            Do
                Dim c = i.ReadByte()
                If c < 0 Then Exit Do
                If c > 0 Or f.Count > 0 Then f.Add(c)
                If f.Count = 7 Then
                    Dim r = Device.Reply(f.ToArray())
                    f.Clear()
                    If r IsNot Nothing Then o.Write(r, 0, 7) : o.Flush()
                End If
            Loop
        End Using
    End Sub

    ' Nothing for a frame to another address, with a wrong checksum, or for what this BUC lacks.
    Public Function Reply(ByVal q() As Byte) As Byte()
        Dim r(6) As Byte, v() As Integer = Nothing
        If q(0) <> Address Or Sum(q) <> q(6) Then Return Nothing
        Select Case q(1)
            Case 0, 16
                Dim p = If(Muted, 0, Power)
                r = {0, p >> 8, p And 255, Temp And 255, Flags Or If(Muted, 0, 8) Or PowerClass << 4, Version << 4, 0}
            Case 1 : Muted = q(2) = 0 : r(2) = q(2)
            Case 2 : Address = q(2) : r(1) = Address
            Case 3 : r(1) = Frequency >> 8 : r(2) = Frequency And 255
            Case 4, 5
                If Not Att.ContainsKey(q(2)) Then
                    r(3) = &HAA
                Else
                    If q(1) = 5 Then Att(q(2)) = {q(3), q(4), q(5)}
                    Att(q(2)).CopyTo(r, 3)
                End If
            Case 6
                Dim s As New Buc
                Muted = s.Muted : Att = s.Att : Band = s.Band
            Case 7 : r = {0, FanFlags, FanHours >> 16, (FanHours >> 8) And 255, FanHours And 255, 0, 0}
            Case 8 : If Not Supply.TryGetValue(q(2), v) Then Return Nothing
                r = {0, q(2), v(0), v(1) >> 8, v(1) And 255, 0, 0}
            Case 9 : If Not Sensor.TryGetValue(q(2), v) Then Return Nothing
                r = {0, q(2), v(0), v(1) And 255, 0, 0, 0}
            Case 10 : If Not Monitor.TryGetValue(q(2), v) Then Return Nothing
                r = {0, q(2), v(0), v(1) >> 8, v(1) And 255, 0, 0}
            Case 11 : r(1) = Alarms And 255 : r(2) = Alarms >> 8
            Case 12 : r(1) = Address
            Case 13, 14, 15
                If q(1) > 13 Then Band = q(1) - 14
                r(1) = Address : r(2) = Band
            Case Else : Return Nothing
        End Select
        r(0) = Address << 4
        r(6) = Sum(r)
        Return r
    End Function

    Private Shared Function Sum(ByVal d() As Byte) As Byte
        Dim a As Integer
        For i = 0 To 5 : a += d(i) : Next
        Return a And 255
    End Function
End Class
