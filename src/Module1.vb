''' <summary>
''' Talks to a serial device through the port object held by Form2 and shows its replies on Form2's
''' controls. DefPort, called by MyCon, opens the port named in Form1's combo box at 9600 baud, 8N1.
''' SendCom turns space-separated hex text into bytes, appends a sum checksum and writes the frame.
''' It then calls RecvCom, which waits for a 7-byte reply, passes it to DecResp and closes the port;
''' the next SendCom reopens it. DecResp picks its decoding from IdCmd, so callers must set IdCmd
''' before sending. IFmode selects handshake and framing, IFmode2 the status decoding, and a checked
''' Rpt control appends rows to Status.csv.
''' </summary>
Module Module1
    Public Resp() As Byte
    Public Cardat(220) As Byte
    Public TAtt As Integer = 0
    Dim ftHandle As Long
    Public IFmode As Boolean = True
    Public IFmode2 As Boolean = True
    Public BucAdd As Byte
    ''' <summary>
    ''' Index of the command just sent; RecvCom reads it before decoding, and DecResp selects its
    ''' Select Case branch from it.
    ''' </summary>
    Public IdCmd As Integer = 0
    Public Amode As Integer
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)
    Public sysCmnd() As String
    ''' <summary>
    ''' Maps ATTVal linearly downward in steps of 8: for example ATTVal 10 gives (31 - 10) * 8 =
    ''' 168, and 31 gives 0.
    ''' </summary>
    Private Function Acode(ByVal ATTVal As Integer) As Integer
        Acode = (31 - ATTVal) * 8
    End Function

    ''' <summary>
    ''' Returns True only when DefPort opened the port and no error is pending afterwards; if
    ''' DefPort fails, no message is shown and False is returned.
    ''' </summary>
    Public ReadOnly Property MyCon()
        Get
            Call AppearDisp()
            If DefPort Then 'open commiunication port
                On Error Resume Next
                Call DesAppearDisp()
                ' Resume Next lets a pending error survive to this check, which shows a message
                ' and reports failure instead of throwing.
                If Err.Number Then
                    If MsgBox("You can not conect to BUC. Check ComPort Number.") = vbOK Then Err.Clear()
                    Return False
                End If
                Return True
            Else
                Return False
            End If
        End Get
    End Property
#Region "COM Select PICK"


    ''' <summary>
    ''' Builds and opens a fresh port on each read. The return value starts as False and stays so if
    ''' anything raises an error, because control jumps past the Return True.
    ''' </summary>
    Public ReadOnly Property DefPort()
        Get
            DefPort = False
            ' Sets the shared BucAdd field as a side effect of every connection attempt.
            BucAdd = 1   'Default BUC # 2

            ' Resets Form2's index text boxes before the port is reopened.
            Call InitIndex()
            On Error GoTo ErrPort
            ' A new SerialPort replaces the previous one, closed first, on each call, using 9600
            ' baud, 8 data bits, no parity and 1 stop bit.
            If Form2.SerialPort1.IsOpen Then Form2.SerialPort1.Close()
            Form2.SerialPort1 = New System.IO.Ports.SerialPort
            Form2.SerialPort1.PortName = Form1.ComboBox1.Text()
            Form2.SerialPort1.BaudRate = 9600
            Form2.SerialPort1.Parity = IO.Ports.Parity.None
            Form2.SerialPort1.StopBits = IO.Ports.StopBits.One
            Form2.SerialPort1.DataBits = 8

            ' IFmode True means no RTS/DTR lines and no handshake. False raises RTS and DTR and
            ' uses RTS flow control; in that mode SendCom also prefixes two zero bytes.
            If IFmode Then
                Form2.SerialPort1.RtsEnable = False
                Form2.SerialPort1.DtrEnable = False
                Form2.SerialPort1.Handshake = IO.Ports.Handshake.None
            Else
                Form2.SerialPort1.RtsEnable = True
                Form2.SerialPort1.DtrEnable = True
                Form2.SerialPort1.Handshake = IO.Ports.Handshake.RequestToSend
            End If

            If Not Form2.SerialPort1.IsOpen Then
                Form2.SerialPort1.Open()      'to open Myport Object

            End If

            Return True
ErrPort:

        End Get
    End Property

#End Region
#Region "Close ComPort"
    ''' <summary>
    ''' Closes the port if open and returns True; the pending-error check only matters if an error
    ''' is left set on entry.
    ''' </summary>
    Public ReadOnly Property MyDisCon()
        Get
            Call AppearDisp()
            On Error GoTo ErrPort
            If Form2.SerialPort1.IsOpen Then Form2.SerialPort1.Close()  'close the port
            If Err.Number Then Return False
            Return True
ErrPort:

        End Get
    End Property

#End Region
#Region "Write Com Sub"
    '-----------------------------------------------------------------------------------------------------------
    Function RecvCom() As Boolean
        Dim RcvStr(6) As Byte
        Dim m As Integer
        Dim j As Byte

        ' IdCmd is copied on entry so decoding uses the id that was current when the reply wait
        ' began.
        m = IdCmd
        Do While Form2.SerialPort1.BytesToRead < 7
            System.Threading.Thread.Sleep(10)
            j = j + 1
            If j > 50 Then Exit Do  'Time Out 500 Ms
        Loop

        If j > 100 Then
            Form2.SerialPort1.DiscardInBuffer()
            RecvCom = False
        ElseIf Form2.SerialPort1.BytesToRead >= 7 Then
            Form2.SerialPort1.Read(RcvStr, 0, 7)
            Form2.TextBoxResp.Text() = DecResp(RcvStr, m)
            RecvCom = True
        Else
            Form2.SerialPort1.DiscardInBuffer()
            ' RcvStr is still all zeros here, so DecResp takes its no-reply path (logging when Rpt
            ' is checked) before the text is replaced.
            Form2.TextBoxResp.Text() = DecResp(RcvStr, m)
            Form2.TextBoxResp.Text = "Ack Timeout!"
        End If

        Form2.SerialPort1.Close()
        Form2.WakeButton()
    End Function

    ''' <summary>
    ''' Opens the port if a previous RecvCom closed it, encodes Comnd, frames it according to
    ''' IfMode, writes it and returns whatever RecvCom reports.
    ''' </summary>
    Function SendCom(ByVal Comnd As String, Optional ByVal Id As Boolean = True) As Boolean
        If Not Form2.SerialPort1.IsOpen Then Form2.SerialPort1.Open()

        Dim j As Integer = 0
        Dim InputByte() As Byte = CHex2Byte(Comnd, Id)
        Dim OutputByte() As Byte

        If IFmode Then
            OutputByte = InputByte
        Else
            ' Shifts the frame right by two bytes behind two zero bytes: a 7-byte command becomes
            ' 9 bytes, 00 00 followed by the original 7.
            ReDim OutputByte(InputByte.Length + 1)
            For j = 0 To InputByte.Length + 1
                If j < 2 Then
                    OutputByte(j) = 0
                Else
                    OutputByte(j) = InputByte(j - 2)
                End If
            Next
        End If

        Form2.SerialPort1.Write(OutputByte, 0, OutputByte.Length)
        ' The reply is waited for even while the frame is still leaving the write buffer.
        Return RecvCom()  'Wait Ack
    End Function
#End Region
#Region "Decode Resp --------------------------------"

    ''' <summary>
    ''' Decodes a 7-byte reply into Form2's fields for command Id and returns a hex dump of the
    ''' reply. The first six bytes appear one per line, and the last line is empty or shows a
    ''' checksum error message.
    ''' </summary>
    Private ReadOnly Property DecResp(ByVal Resp() As Byte, ByVal Id As Integer)
        Get
            Dim Resp2 As String = ""
            On Error Resume Next
            ' A zero first byte is treated as no reply, so a real reply starting with 0 is also
            ' reported as a timeout.
            If Resp(0) = 0 Then
                If Form2.Rpt.Checked = True Then
                    Resp2 = "Response Timeout.Command Id= " & (Id + 1).ToString & "," & Format(Now(), "MM/d/yyyy,HH:mm:ss")
                    WriteLog(Resp2 & vbNewLine)
                End If
                Return "Response Timeout!"
            End If

            ' In each branch the address shown in Dat01 comes from the high nibble of byte 0,
            ' displayed as two digits by Cid.
            Select Case Id
                Case 0, 1, 2, 3, 16
                    ' With IFmode2 set, only ids 0-3 are decoded separately, and id 16 updates
                    ' nothing. With it cleared, every id in this group gets the full status
                    ' decode.
                    If IFmode2 Then
                        Select Case Id
                            Case 0
                                Form2.Dat01.Text = Cid(Resp(0) >> 4)
                                ' Two bytes form a big-endian value in hundredths: 0x04, 0xB0
                                ' gives 1200 / 100 = 12.
                                Form2.Dat02.Text = ((CInt(Resp(1)) * 256) + Resp(2)) / 100
                                Form2.Dat03.Text = GetTemp(Resp(3))
                                Form2.Dat04.Text = DecAlarm(Resp(4) Mod 2, Form2.Dat04, 0)
                                ' Each Mod difference shifted right isolates one bit of byte 4.
                                ' For 0x3A (58): bit0 = 0, bit1 = 1 (Unlock), bit2 = 0, bit3 = 1
                                ' (Mute Off, Transmit On), and the high nibble 3 gives "5W".
                                Form2.Dat05.Text = DecAlarm((((Resp(4) Mod 4) - (Resp(4) Mod 2)) >> 1), Form2.Dat05, 7)
                                Form2.Dat06.Text = DecAlarm((((Resp(4) Mod 8) - (Resp(4) Mod 4)) >> 2), Form2.Dat06, 8)
                                Form2.Dat07.Text = DecAlarm((((Resp(4) Mod 16) - (Resp(4) Mod 8)) >> 3), Form2.Dat07, 4)
                                Form2.Dat08.Text = DecPowClass(Resp(4) >> 4)
                                ' Byte 5's high nibble is shown as a plain number; its low nibble
                                ' is ignored.
                                Form2.Dat09.Text = Resp(5) >> 4

                                ' Tests bit 3 of byte 4, the same bit shown in Dat07, to switch
                                ' the transmit label.
                                If (Resp(4) Mod 16) - (Resp(4) Mod 8) = 8 Then
                                    Form2.SwLabel.Visible = True
                                    Form2.SwLabel.Text = "Transmit On"
                                    Form2.SwLabel.ForeColor = Color.Red
                                Else
                                    Form2.SwLabel.Visible = True
                                    Form2.SwLabel.Text = "Transmit Off"
                                    Form2.SwLabel.ForeColor = Color.Black
                                End If
                            Case 1
                                Form2.Dat01.Text = Cid(Resp(0) >> 4)
                                Form2.Dat07.Text = Resp(2)
                            Case 2
                                Form2.Dat01.Text = Cid(Resp(0) >> 4)
                                Form2.BucAdd1.Text = Cid(Resp(1))
                            Case 3
                                Form2.Dat01.Text = Cid(Resp(0) >> 4)
                                Form2.dtFreq.Text = CInt(Resp(1)) * 256 + Resp(2)
                        End Select
                    Else
                        Form2.Dat01.Text = Cid(Resp(0) >> 4)
                        Form2.Dat02.Text = ((CInt(Resp(1)) * 256) + Resp(2)) / 100
                        Form2.Dat03.Text = GetTemp(Resp(3))
                        Form2.Dat04.Text = DecAlarm(Resp(4) Mod 2, Form2.Dat04, 0)
                        Form2.Dat05.Text = DecAlarm((((Resp(4) Mod 4) - (Resp(4) Mod 2)) >> 1), Form2.Dat05, 7)
                        Form2.Dat06.Text = DecAlarm((((Resp(4) Mod 8) - (Resp(4) Mod 4)) >> 2), Form2.Dat06, 8)
                        Form2.Dat07.Text = DecAlarm((((Resp(4) Mod 16) - (Resp(4) Mod 8)) >> 3), Form2.Dat07, 4)
                        Form2.Dat08.Text = DecPowClass(Resp(4) >> 4)
                        Form2.Dat09.Text = Resp(5) >> 4

                        If (Resp(4) Mod 16) - (Resp(4) Mod 8) = 8 Then
                            Form2.SwLabel.Visible = True
                            Form2.SwLabel.Text = "Transmit On"
                            Form2.SwLabel.ForeColor = Color.Red
                        Else
                            Form2.SwLabel.Visible = True
                            Form2.SwLabel.Text = "Transmit Off"
                            Form2.SwLabel.ForeColor = Color.Black
                        End If
                    End If
                Case 4
                    Dim A As Single
                    Form2.Dat01.Text = Cid(Resp(0) >> 4)
                    ' Combines three bytes as tens, units and tenths: bytes 1, 2, 5 give 1 * 10 +
                    ' 2 + 0.5 = 12.5.
                    A = ((CInt(Resp(3)) * 10) + Resp(4)) + Resp(5) / 10
                    Form2.dtAtt.Text = A
                Case 5
                    Dim A As Single
                    Form2.Dat01.Text = Cid(Resp(0) >> 4)
                    A = ((CInt(Resp(3)) * 10) + Resp(4)) + Resp(5) / 10

                    ' A value of 170 in byte 3 is shown as 0 without the range check. Any other
                    ' value at or above 16 only shows a message and leaves dtAtt unchanged.
                    If Resp(3) = 170 Then
                        Form2.dtAtt.Text = 0
                    Else
                        If A < 0 Or A >= 16 Then

                            If MsgBox("Error! -- Value is out of range.") Then
                                Err.Clear()
                            End If
                        Else
                            Form2.dtAtt.Text = A

                        End If
                    End If

                Case 6
                    Form2.Dat01.Text = Cid(Resp(0) >> 4)
                Case 7
                    Form2.Dat01.Text = Cid(Resp(0) >> 4)
                    Form2.almFan.Text = DecAlarm(Resp(1) And 1, Form2.almFan, 0)
                    Form2.almFanLife.Text = DecAlarm((Resp(1) And 2) >> 1, Form2.almFanLife, 5)
                    Form2.FanStatus.Text = DecAlarm((Resp(1) And 16) >> 4, Form2.FanStatus, 6)
                    ' Fan life is a 24-bit big-endian count built from bytes 2, 3 and 4: 0x01,
                    ' 0x00, 0x02 gives 65536 + 0 + 2 = 65538.
                    Form2.dtFanlife.Text = CInt(Resp(2)) * 65536 + CInt(Resp(3)) * 256 + Resp(4)
                Case 8
                    Form2.Dat01.Text = Cid(Resp(0) >> 4)
                    Form2.IdPS.Text = Resp(1)
                    ' Alarm style 2 turns 0 into Normal, 1 into UnderLimit and any other value
                    ' into OverLimit.
                    Form2.almPS.Text = DecAlarm(Resp(2), Form2.almPS, 2)
                    Form2.dtPS.Text = ((CInt(Resp(3)) * 256) + Resp(4)) / 100
                Case 9
                    Form2.Dat01.Text = Cid(Resp(0) >> 4)
                    Form2.IdTemp.Text = Resp(1)
                    Form2.almTmp.Text = DecAlarm(Resp(2), Form2.almTmp, 0)
                    Form2.dtTemp.Text = GetTemp(Resp(3))
                Case 10
                    Form2.Dat01.Text = Cid(Resp(0) >> 4)
                    Form2.IdPM.Text = DecAlarm(Resp(1), Form2.IdPM, 3)
                    Form2.almPM.Text = DecAlarm(Resp(2), Form2.almPM, 0)
                    Form2.dtPM.Text = ((CInt(Resp(3)) * 256) + Resp(4)) / 100
                Case 11
                    Form2.Dat01.Text = Cid(Resp(0) >> 4)
                    ' Bytes 1 and 2 carry 16 alarm flags, one per bit and lowest bit first. Bits 5
                    ' and 6 of byte 1 use the OutOfRange wording, and bit 6 is shown in Talm15
                    ' while bit 7 is shown in Talm06.
                    Form2.Talm00.Text = DecAlarm(Resp(1) And 1, Form2.Talm00, 0)
                    Form2.Talm01.Text = DecAlarm((Resp(1) And 2) >> 1, Form2.Talm01, 0)
                    Form2.Talm02.Text = DecAlarm((Resp(1) And 4) >> 2, Form2.Talm02, 0)
                    Form2.Talm03.Text = DecAlarm((Resp(1) And 8) >> 3, Form2.Talm03, 0)
                    Form2.Talm04.Text = DecAlarm((Resp(1) And 16) >> 4, Form2.Talm04, 0)
                    Form2.Talm05.Text = DecAlarm((Resp(1) And 32) >> 5, Form2.Talm05, 1)
                    Form2.Talm15.Text = DecAlarm((Resp(1) And 64) >> 6, Form2.Talm15, 1)
                    Form2.Talm06.Text = DecAlarm((Resp(1) And 128) >> 7, Form2.Talm06, 0)
                    Form2.Talm07.Text = DecAlarm((Resp(2) And 1), Form2.Talm07, 0)
                    Form2.Talm08.Text = DecAlarm((Resp(2) And 2) >> 1, Form2.Talm08, 0)
                    Form2.Talm09.Text = DecAlarm((Resp(2) And 4) >> 2, Form2.Talm09, 0)
                    Form2.Talm10.Text = DecAlarm((Resp(2) And 8) >> 3, Form2.Talm10, 0)
                    Form2.Talm11.Text = DecAlarm((Resp(2) And 16) >> 4, Form2.Talm11, 0)
                    Form2.Talm12.Text = DecAlarm((Resp(2) And 32) >> 5, Form2.Talm12, 0)
                    Form2.Talm13.Text = DecAlarm((Resp(2) And 64) >> 6, Form2.Talm13, 0)
                    Form2.Talm14.Text = DecAlarm((Resp(2) And 128) >> 7, Form2.Talm14, 0)

                Case 12
                    ' Only the low nibble of byte 1 is used as the address here; ids 13-15 use
                    ' only its lowest bit.
                    Form2.BucAdd2.Text = Cid(Resp(1) And 15)
                Case 13, 14, 15
                    Form2.BucAdd2.Text = Cid(Resp(1) And 1)
                    ' Byte 2 values other than 0 and 1 leave the band label as it was.
                    If Resp(2) = 0 Then
                        Form2.BandLabel.Visible = True
                        Form2.BandLabel.Text = "Universal"
                    ElseIf Resp(2) = 1 Then
                        Form2.BandLabel.Visible = True
                        Form2.BandLabel.Text = "Standard"
                    End If

            End Select
            ' Writes the nine Dat fields for every id, not only status replies. The date format
            ' contains a comma, so each row fills both the Date and Time columns of StartLog's
            ' header.
            If Form2.Rpt.Checked = True Then
                Resp2 = Form2.Dat01.Text & "," & Form2.Dat02.Text & "," & Form2.Dat03.Text & "," & Form2.Dat04.Text & "," & Form2.Dat05.Text & "," & Form2.Dat06.Text & "," & Form2.Dat07.Text & "," & Form2.Dat08.Text & "," & Form2.Dat09.Text & "," & Format(Now(), "MM/d/yyyy,HH:mm:ss")
                WriteLog(Resp2 & vbNewLine)
            End If


            Dim Byte2hexStr() As String
            Dim Out As String
            Dim i As Integer
            ReDim Byte2hexStr(Resp.GetLength(0) - 1)
            ' The loop stops one short of the last element, so the final slot is kept for the
            ' checksum result. Each byte is offset by 256 so Hex always gives three digits, and
            ' the last two are kept: 10 becomes 266, "10A", "0A".
            For i = 0 To UBound(Byte2hexStr, 1) - 1
                Byte2hexStr(i) = Mid(Hex(Resp(i) + 256), 2, 2)
            Next i

            ' Csf sums bytes 0-5 modulo 256, and this compares that sum with byte 6, the final
            ' byte of the 7-byte reply.
            If Csf(Resp) = Resp(Resp.Length - 1) Then
                Byte2hexStr(i) = ""
            Else
                Byte2hexStr(i) = "Check SUM Error"
            End If
            Out = Join(Byte2hexStr, vbCrLf)
            Return Out
        End Get
    End Property

    ''' <summary>
    ''' Reads the byte as a signed two's-complement value: 20 stays 20, and 250 becomes 250 - 256 =
    ''' -6.
    ''' </summary>
    Function GetTemp(ByVal t As Byte) As String
        If t < 128 Then
            Return Format(t, "#0")
        Else
            Return Format(t - 256, "#0")
        End If
    End Function

    ''' <summary>
    ''' Maps 0 to "1" and any other value to "0".
    ''' </summary>
    Private Function FInv(ByRef f As Integer) As String
        Select Case f
            Case 0
                Return "1"
            Case Else
                Return "0"
        End Select
    End Function


    ''' <summary>
    ''' Turns each byte into the character with that code and joins them in order.
    ''' </summary>
    Private Function TextJoin(ByVal d() As Byte) As String
        Dim s As String = ""
        For Each a In d
            s = s & Chr(a)
        Next
        Return s
    End Function

#End Region
#Region "Appear Controls in Main Form"
    Private Sub AppearDisp()

    End Sub
    Private Sub DesAppearDisp()

    End Sub

#End Region

    ''' <summary>
    ''' Resets Form2's address and index boxes to "01" and the power monitor direction to "Forward".
    ''' DefPort calls it before each port open.
    ''' </summary>
    Public Sub InitIndex()
        Form2.BucAdd0.Text = "01"
        Form2.BucAdd1.Text = "01"
        Form2.IdAtt.Text = "01"
        Form2.IdPM.Text = "Forward"
        Form2.IdPS.Text = "01"
        Form2.IdTemp.Text = "01"
    End Sub
    ''' <summary>
    ''' Parses each space-separated token as hex into one byte and stores the checksum from Cs in
    ''' the extra final slot. "01 02 03 04 05 06" gives those six bytes plus 0x15, since 21 = 0x15.
    ''' Tokens must be valid hex that fits a byte, and an empty token fails to parse.
    ''' </summary>
    Private Function CHex2Byte(ByVal strCom As String, Optional ByVal Id As Boolean = True)
        Dim tcmd As String() = Split(strCom, " ")
        Dim tcmdb(tcmd.Length) As Byte
        Dim i As Integer = 0
        Dim d As String
        For Each d In tcmd
            tcmdb(i) = Convert.ToInt32(d, 16)
            i += 1
        Next


        tcmdb(i) = Cs(tcmd)
        Return tcmdb

    End Function
    ''' <summary>
    ''' Adds the hex values of the first six tokens and keeps the low 8 bits: 0xFF + 0x02 + four
    ''' zeros = 257, which gives 1.
    ''' </summary>
    Private Function Cs(ByVal d() As String)
        Dim acc As Integer = 0

        On Error GoTo ErrOut

        For i = 0 To 5
            acc = acc + Convert.ToInt32(d(i), 16)
        Next

ErrOut:
        ' With fewer than six tokens the out-of-range index jumps here, so the checksum covers only
        ' the tokens present.
        Return acc Mod 256
    End Function
    ''' <summary>
    ''' Uses the same sum as Cs but over raw reply bytes 0-5, so a reply whose byte 6 equals that
    ''' sum modulo 256 passes.
    ''' </summary>
    Private Function Csf(ByVal d() As Byte)
        Dim acc As Integer = 0

        On Error GoTo ErrOut

        For i = 0 To 5
            acc = acc + d(i)
        Next

ErrOut:
        Return acc Mod 256
    End Function

    ''' <summary>
    ''' Codes 1-12 map to power ratings from 2 W up to 100 W; 0 and anything from 13 up give "None".
    ''' </summary>
    Private Function DecPowClass(ByRef cls As Byte)
        Select Case cls
            Case 0
                Return "None"
            Case 1
                Return "2W"
            Case 2
                Return "4W"
            Case 3
                Return "5W"
            Case 4
                Return "8W"
            Case 5
                Return "10W"
            Case 6
                Return "16W"
            Case 7
                Return "20W"
            Case 8
                Return "25W"
            Case 9
                Return "40W"
            Case 10
                Return "60W"
            Case 11
                Return "80W"
            Case 12
                Return "100W"
            Case 13
                Return "None"
            Case 14
                Return "None"
            Case 15
                Return "None"
            Case Else
                Return "None"
        End Select

    End Function

    ''' <summary>
    ''' Pads to two digits by adding 100 and dropping the first character: 5 gives "105", then "05".
    ''' This holds for values 0-99.
    ''' </summary>
    Function Cid(ByVal Id As Byte) As String

        Return (100 + Id).ToString.Substring(1)

    End Function
    ''' <summary>
    ''' Returns the text for flag flg in alarm style id, and for every style except 3 sets objText's
    ''' colour late-bound: black for 0 and red otherwise. Style 3 returns a direction and leaves the
    ''' colour alone, and unknown styles fall back to Normal or Error.
    ''' </summary>
    Public Function DecAlarm(ByVal flg As Byte, ByRef objText As Object, Optional ByVal id As Integer = 0) As String
        Select Case id
            Case 0
                If flg = 0 Then
                    objText.ForeColor = Color.Black
                    Return "Normal"
                Else
                    objText.ForeColor = Color.Red
                    Return "Fail"
                End If
            Case 1
                If flg = 0 Then
                    objText.ForeColor = Color.Black
                    Return "Normal"
                Else
                    objText.ForeColor = Color.Red
                    Return "OutOfRange"
                End If
            Case 2
                If flg = 0 Then
                    objText.ForeColor = Color.Black
                    Return "Normal"
                ElseIf flg = 1 Then
                    objText.ForeColor = Color.Red
                    Return "UnderLimit"
                Else
                    objText.ForeColor = Color.Red
                    Return "OverLimit"
                End If
            Case 3
                If flg = 0 Then
                    Return "Forward"
                Else
                    Return "Reverse"
                End If
            Case 4
                If flg = 0 Then
                    objText.ForeColor = Color.Black
                    Return "Mute On"
                Else
                    objText.ForeColor = Color.Red
                    Return "Mute Off"
                End If

            Case 5
                If flg = 0 Then
                    objText.ForeColor = Color.Black
                    Return "Normal"
                Else
                    objText.ForeColor = Color.Red
                    Return "OverLimit"
                End If
            Case 6
                If flg = 0 Then
                    objText.ForeColor = Color.Black
                    Return "STOP"
                Else
                    objText.ForeColor = Color.Red
                    Return "Operating"
                End If

            Case 7
                If flg = 0 Then
                    objText.ForeColor = Color.Black
                    Return "Normal"
                Else
                    objText.ForeColor = Color.Red
                    Return "Unlock"
                End If
            Case Else
                If flg = 0 Then
                    objText.ForeColor = Color.Black
                    Return "Normal"
                Else
                    objText.ForeColor = Color.Red
                    Return "Error"
                End If
        End Select


    End Function
    ''' <summary>
    ''' Appends the text as given to Status.csv on the current user's desktop; AppendAllText creates
    ''' the file if it does not exist yet.
    ''' </summary>
    Public Sub WriteLog(ByVal Resp As String)

        Dim strCsvPath = My.Computer.FileSystem.SpecialDirectories.Desktop
        System.IO.File.AppendAllText(strCsvPath + "\Status.csv", Resp)
    End Sub
    ''' <summary>
    ''' Appends the 11-column header to the same file. It does not check for an existing header, so
    ''' each call adds another one.
    ''' </summary>
    Public Sub StartLog()
        Dim Out As String = "Addr,Power,Tsens,Talarm,LoStat,Chksum,MuteCtr,PowCls,SVer,Date,Time" & vbNewLine
        Dim strCsvPath = My.Computer.FileSystem.SpecialDirectories.Desktop
        System.IO.File.AppendAllText(strCsvPath + "\Status.csv", Out)
    End Sub


End Module
