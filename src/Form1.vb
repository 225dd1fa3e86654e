' Drives a single-channel telephone recording box through the native TelsatorDevice1Ch library.
' Button1 opens the device and starts a background reader thread that loops until the form is
' disposed; each pass reads 512-byte data blocks, feeds queued playback audio and decodes 64-byte
' sub-blocks into display text and events. UI handlers take the line off or on hook through
' status-file commands, and queue either synthesized DTMF tones or a raw audio file for playback.
' The two threads share plain fields: the reader writes displaydata, display_event, statustime and
' statusstr, which Timer1 shows, while DialOrPlay sets the play stream, PlayEvent and dialing,
' which the reader consumes.
Imports System.IO
Imports System.Threading
Public Class Form1
    ''' <summary>
    ''' Alternates between 0 and 1 on each Button3 click; 1 means hook command 1 was the last one
    ''' sent.
    ''' </summary>
    Public Count As Long
    ''' <summary>
    ''' These are written by the reader thread and read by Timer1_Tick on the UI thread, which
    ''' clears displaydata and display_event after appending them.
    ''' </summary>
    Public statusstr As String
    Public display_event As String
    Public CPU As String
    Public statustime As String
    Public displaydata As String
    Public Channel As String

    Public Declare Function TelsatorInit Lib "TelsatorDevice1Ch.dll" (ByVal DevicePath As String, ByVal Voltage As Integer) As Integer
    Public Declare Function TelsatorDecode Lib "TelsatorDevice1Ch.dll" (ByVal TelsatorIndex As Integer, ByVal DataBuffer() As Byte, ByVal EventBuffer() As Byte) As Integer
    Public Declare Sub TelsatorClose Lib "TelsatorDevice1Ch.dll" (ByVal TelsatorIndex As Integer)
    Public Declare Function TelsatorReadFile Lib "TelsatorDevice1Ch.dll" (ByVal TelsatorIndex As Byte, ByVal WhichFile As Byte, ByVal buffer() As Byte, ByVal BufferSize As Long) As Long
    Public Declare Function TelsatorWriteFile Lib "TelsatorDevice1Ch.dll" (ByVal TelsatorIndex As Byte, ByVal WhichFile As Byte, ByVal buffer() As Byte, ByVal BufferSize As Long) As Long

    ''' <summary>
    ''' Closed, if set, only after the reader loop ends.
    ''' </summary>
    Public STAHandle As FileStream
    Public DATHandle As FileStream
    ''' <summary>
    ''' Holds synthesized tones for PlayEvent 1, while PlayAudioStream holds an opened file for
    ''' PlayEvent 2.
    ''' </summary>
    Public PlayNumberStream As MemoryStream
    Public PlayAudioStream As FileStream

    ''' <summary>
    ''' Event codes are matched against byte 2 of the event buffer after adding OFFSET, 48, which is
    ''' the ASCII code of '0', so EVENT_FSK matches the character '3'.
    ''' </summary>
    Const EVENT_FSK = 3
    Const EVENT_DTMF = 4
    Const EVENT_RING = 5
    Const EVENT_RING_END = 6
    Const EVENT_BUSY = 7
    Const OFFSET = 48
    ''' <summary>
    ''' Values passed as WhichFile: data blocks use 0, while status reads and commands use 1.
    ''' </summary>
    Const DATA_FILE As Integer = 0
    Const STATUS_FILE As Integer = 1

    Dim FileIndex As Integer
    ''' <summary>
    ''' Dim x(512) makes 513 elements, indexes 0 to 512, while the device calls are passed a size of
    ''' 512.
    ''' </summary>
    Dim Status(512) As Byte
    Dim STAPath As String, DATPath As String

    Dim offhook As Boolean, dialing As Boolean
    Dim IsRecording As Boolean
    ''' <summary>
    ''' 0 when nothing plays, 1 for tones in PlayNumberStream, 2 for a file in PlayAudioStream.
    ''' </summary>
    Dim PlayEvent As Integer
    ''' <summary>
    ''' Any value above 1 makes the next PlayData call write; otherwise it is the value that status
    ''' byte 130 must show before the next write.
    ''' </summary>
    Dim HalfToWrite As Integer
    Dim QuietBlocks As Long
    Public mythread As Thread
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' A negative index means the device did not open, and nothing else happens. HalfToWrite is
        ' set before the thread starts so that its first playback block is written without waiting
        ' on byte 130.
        FileIndex = TelsatorInit(TextBox2.Text, 200)
        If FileIndex >= 0 Then
            HalfToWrite = 10
            Panel1.Visible = True
            Button1.Enabled = False
            Timer1.Enabled = True
            mythread = New Thread(AddressOf ReaderLoop)
            mythread.Start()
            RichTextBox1.Text = "检测到录音盒！" & vbNewLine
        End If
    End Sub
    ''' <summary>
    ''' Each pass reads one data block, hands at most one 512-byte play block to the device, then
    ''' scans the data block as eight 64-byte sub-blocks. The file handles and the device are closed
    ''' only once the loop sees the form disposed.
    ''' </summary>
    Sub ReaderLoop()
        Const len = 512
        Dim num As Integer, eventbuffer(256) As Byte, databuffer(len) As Byte, subbuffer(len) As Byte, playbuffer(len) As Byte
        Dim bytesRead As Integer
        Dim time As Integer = 0
        Dim streamPos As Long
        Do While Not IsDisposed
            time += 1
            ReadData(databuffer)
            If dialing Then  '写入播放
                If PlayEvent = 1 Then
                    ' The position is saved so that a block the device does not take yet is read
                    ' again on the next pass.
                    streamPos = PlayNumberStream.Position
                    bytesRead = PlayNumberStream.Read(playbuffer, 0, len)
                ElseIf PlayEvent = 2 Then
                    streamPos = PlayAudioStream.Position
                    bytesRead = PlayAudioStream.Read(playbuffer, 0, len)
                End If
                ' PlayData's False compares equal to 0 here.
                If PlayData(playbuffer) = 0 Then  '没写入则还原指针
                    If PlayEvent = 1 Then
                        PlayNumberStream.Position = streamPos
                    ElseIf PlayEvent = 2 Then
                        PlayAudioStream.Position = streamPos
                    End If
                Else
                    ' Playback ends only when a 0-byte read is accepted. For example, tones for
                    ' "12" give 3000 bytes: five full blocks, one of 440 bytes, then a seventh
                    ' read of 0 that clears dialing.
                    If bytesRead = 0 Then
                        dialing = False
                        If PlayEvent = 2 Then PlayAudioStream.Close()
                        PlayEvent = 0
                    End If
                End If
            End If
            Dim i As Integer, j As Integer
            For i = 0 To len - 1 Step 64
                ' Only sub-blocks at offsets 0, 64, ... 448 whose first byte is 0 are processed.
                If databuffer(i) = 0 Then
                    For j = 0 To 63
                        subbuffer(j) = databuffer(i + j)
                    Next
                    ' displaydata is overwritten for each such sub-block, so Timer1 shows
                    ' whichever value is present at its tick.
                    displaydata = System.Text.Encoding.ASCII.GetString(subbuffer).Trim & vbNewLine
                    SaveData(subbuffer)
                    ' The decode result is not used; only a nonzero byte 0 in eventbuffer decides
                    ' whether an event becomes text.
                    num = TelsatorDecode(0, subbuffer, eventbuffer)
                    If eventbuffer(0) <> 0 Then display_event = DisplayEvent(eventbuffer)
                End If
            Next i
            ' Status is read on passes 1, 11, 21 and so on.
            If time Mod 10 = 1 Then ReportStatus()
        Loop
        STAHandle?.Close()
        DATHandle?.Close()
        TelsatorClose(FileIndex)

    End Sub
    Function ReadData(ByVal data() As Byte) As Long
        ReadData = TelsatorReadFile(FileIndex, DATA_FILE, data, 512)
    End Function
    Public Function WriteData(ByVal data() As Byte) As Long
        WriteData = TelsatorWriteFile(FileIndex, DATA_FILE, data, 512)
    End Function
    Public Function ReadStatus(ByRef data() As Byte) As Long
        ReadStatus = TelsatorReadFile(FileIndex, STATUS_FILE, data, 512)
    End Function
    Public Function WriteStatus(ByVal data() As Byte) As Long
        WriteStatus = TelsatorWriteFile(FileIndex, STATUS_FILE, data, 512)
    End Function
    ''' <summary>
    ''' Bytes 112 to 119 of the status block are read as an Int64 in the machine's byte order,
    ''' divided by 1000 with whole-number division, and split into minutes and seconds. For example,
    ''' 125000 becomes 125, shown as "2:5" because seconds are not zero-padded. Byte 8 is shown as a
    ''' plain decimal number.
    ''' </summary>
    Sub ReportStatus()
        Dim tickBytes(8) As Byte, i As Integer
        ReadStatus(Status)
        For i = 0 To 7
            tickBytes(i) = Status(112 + i)
        Next
        Dim ticks As Long
        ticks = BitConverter.ToInt64(tickBytes, 0)
        ticks \= 1000
        Dim Minute, seconds As Integer
        Minute = CInt(ticks \ 60)
        seconds = CInt(ticks Mod 60)
        statustime = Minute.ToString & ":" & seconds.ToString
        statusstr = Status(8).ToString
    End Sub
    ''' <summary>
    ''' The command is the four fixed bytes 55 AA 66 BB, then v at index 4, with the rest zero,
    ''' written to the status file. Button3 sends 1 when taking the line off hook and 0 when hanging
    ''' up.
    ''' </summary>
    Sub WriteCommand(ByVal v As Byte)
        Dim cmd(512) As Byte
        cmd(0) = &H55
        cmd(1) = &HAA
        cmd(2) = &H66
        cmd(3) = &HBB
        cmd(4) = v
        WriteStatus(cmd)
    End Sub
    ''' <summary>
    ''' Appends one keypress to PlayNumberStream: 1000 samples at 8000 samples per second, which is
    ''' 125 ms, followed by 500 bytes of 0. Each key maps to one row and one column frequency of the
    ''' standard DTMF keypad.
    ''' </summary>
    Sub CreateTone(ByVal KeyValue As Char)
        Dim f1, f2 As Integer
        Dim tdata(1000) As Byte
        Dim silence(500) As Byte
        ' Any other character leaves f1 and f2 at 0 and the amplitudes at 0, so its 1000 samples
        ' stay at 128, a pause. This includes the space and '-' that AllNumber accepts.
        Select Case KeyValue
            Case "1"c
                f1 = 697 : f2 = 1209
            Case "2"c
                f1 = 697 : f2 = 1336
            Case "3"c
                f1 = 697 : f2 = 1477
            Case "A"c
                f1 = 697 : f2 = 1633
            Case "4"c
                f1 = 770 : f2 = 1209
            Case "5"c
                f1 = 770 : f2 = 1336
            Case "6"c
                f1 = 770 : f2 = 1477
            Case "B"c
                f1 = 770 : f2 = 1633
            Case "7"c
                f1 = 852 : f2 = 1209
            Case "8"c
                f1 = 852 : f2 = 1336
            Case "9"c
                f1 = 852 : f2 = 1477
            Case "C"c
                f1 = 852 : f2 = 1633
            Case "*"c
                f1 = 941 : f2 = 1209
            Case "0"c
                f1 = 941 : f2 = 1336
            Case "#"c
                f1 = 941 : f2 = 1477
            Case "D"c
                f1 = 941 : f2 = 1633
        End Select
        Dim amp1 As Integer, amp2 As Integer
        Dim Omega1, Omega2 As Double
        Dim v As Integer
        ' Peaks reach 128 + 64 + 83 = 275 and troughs reach -19, so both clipping branches below
        ' are used.
        If f1 > 0 Then amp1 = 64 : amp2 = 83
        ' Radians per sample; 697 Hz gives about 0.547.
        Omega1 = 2 * Math.PI * f1 / 8000
        Omega2 = 2 * Math.PI * f2 / 8000
        Dim i As Integer
        For i = 0 To 999
            ' The Double sum is converted implicitly to Integer, rounding to the nearest value.
            v = 128 + Math.Cos(i * Omega1) * amp1 + Math.Cos(i * Omega2) * amp2
            If v > 255 Then
                tdata(i) = 255
            ElseIf v < 0 Then
                tdata(i) = 0
            Else
                tdata(i) = CByte(v)
            End If
        Next
        PlayNumberStream.Write(tdata, 0, 1000)
        For i = 0 To 499
            silence(i) = 0
        Next
        PlayNumberStream.Write(silence, 0, 500)
    End Sub
    ''' <summary>
    ''' Each character adds 1500 bytes, so an n-character string yields 1500 times n bytes.
    ''' </summary>
    Public Sub CreateTones(ByVal tones As String)
        Dim i As Integer
        For i = 0 To tones.Length - 1
            CreateTone(tones(i))
        Next i
    End Sub
    ''' <summary>
    ''' Returns 1 when playback was queued and 0 when the line is on hook or the file is missing.
    ''' Only strings made of digits, spaces and dashes are dialed; any other text is taken as a file
    ''' path, so letters, '*' and '#' never reach CreateTone from here.
    ''' </summary>
    Function DialOrPlay(ByVal PhoneOrFile As String) As Integer
        If offhook Then
            If AllNumber(PhoneOrFile) = 1 Then
                PlayNumberStream = New MemoryStream
                CreateTones(PhoneOrFile)
                ' Writing left the position at the end, where the reader would read 0 bytes and
                ' stop at once.
                PlayNumberStream.Seek(0, SeekOrigin.Begin)
                PlayEvent = 1
            Else
                ' The file's bytes are played as read, with no header parsing. A file that does
                ' not exist queues nothing, and 0 is returned.
                If Not File.Exists(PhoneOrFile) Then Return 0
                PlayAudioStream = New FileStream(PhoneOrFile, FileMode.Open, FileAccess.Read)
                PlayAudioStream.Seek(0, SeekOrigin.Begin)
                PlayEvent = 2
            End If
            ' dialing is set after the stream and PlayEvent, which the reader thread uses once it
            ' sees dialing.
            dialing = True
            Return 1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' An empty string also returns 1.
    ''' </summary>
    Function AllNumber(ByVal s As String) As Integer
        Dim i As Integer
        For i = 0 To s.Length - 1
            If (s(i) <> " ") And (s(i) <> "-") And ((s(i) < "0") Or (s(i) > "9")) Then
                Return 0
            End If
        Next i
        Return 1
    End Function
    ''' <summary>
    ''' Writes only when status byte 130 matches HalfToWrite, then waits for the other value. Trace:
    ''' starting from 10 with byte 130 at 0, it writes and sets 1; while the byte stays 0, calls
    ''' return False; when the byte turns 1, it writes and sets 0.
    ''' </summary>
    Function PlayData(ByVal data() As Byte) As Boolean
        Dim tdata(512) As Byte, i As Integer, v As Integer
        Dim curStatus(512) As Byte
        ReadStatus(curStatus)
        If HalfToWrite > 1 Or HalfToWrite = curStatus(130) Then
            HalfToWrite = 1 - curStatus(130)
            For i = 0 To 511
                v = data(i)
                ' Each sample is raised by 64 and capped at 255, so a tone sample of 200 is sent
                ' as 255 and a silence byte of 0 as 64.
                v += 64
                If v > 255 Then tdata(i) = 255 Else tdata(i) = CByte(v)
            Next
            WriteData(tdata)
            Return True
        End If
        Return False
    End Function
    Sub SaveData(ByVal data() As Byte)
        ' Recording starts when byte 1 exceeds 10. It stops after more than 100 consecutive blocks
        ' below 10. A value of exactly 10 does not start recording, and it resets the count.
        If Not IsRecording And data(1) > 10 Then
            IsRecording = True
        End If
        If IsRecording Then
            If data(1) < 10 Then
                QuietBlocks += 1
                If QuietBlocks > 100 Then IsRecording = False
            Else
                ' The block that starts recording always lands here, since its byte 1 is above 10,
                ' so the count restarts at 0.
                QuietBlocks = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty string for unmatched codes such as EVENT_BUSY, and Timer1 then appends
    ''' nothing.
    ''' </summary>
    Function DisplayEvent(ByVal Eventbuf() As Byte) As String
        Dim s As String = ""
        Select Case Eventbuf(2)
            Case EVENT_FSK + OFFSET
                Dim Phone(16) As Byte, I As Integer
                ' Bytes 16 to 31 hold the caller number; Phone has 17 elements, so a trailing NUL
                ' character is converted too.
                For I = 0 To 15
                    Phone(I) = Eventbuf(I + 16)
                Next
                s = "来电：" + System.Text.Encoding.ASCII.GetChars(Phone)
                s += vbNewLine
            Case EVENT_DTMF + OFFSET
                ' For keypress and ring events, the whole event buffer is converted rather than a
                ' slice.
                s = "按键：" + System.Text.Encoding.ASCII.GetChars(Eventbuf)
                s += vbNewLine
            Case EVENT_RING + OFFSET
                s = "振铃 " + System.Text.Encoding.ASCII.GetChars(Eventbuf)
                s += vbNewLine
            Case EVENT_RING_END + OFFSET
                s = "结束振铃 " + System.Text.Encoding.ASCII.GetChars(Eventbuf)
                s += vbNewLine
        End Select
        Return s
    End Function
    ''' <summary>
    ''' Runs on the UI thread and is the only place where the reader thread's text fields reach the
    ''' controls.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        StatusStrip1.Items(0).Text = "设备时间:  " + statustime
        StatusStrip1.Items(1).Text = "通道线路电压:  " + statusstr
        Label4.Visible = IsRecording
        If displaydata <> "" Then
            RichTextBox1.Text += displaydata
            displaydata = ""
        End If
        If display_event <> "" Then
            RichTextBox1.Text += display_event
            display_event = ""
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Starting from 0, the first click gives 1 and takes the line off hook; DialOrPlay queues
        ' audio only while offhook is True.
        Count = (Count + 1) Mod 2
        If Count = 0 Then
            offhook = False
            WriteCommand(0)
            Me.Button3.Text = "摘机"
            RichTextBox1.Text += "Hanging" & vbNewLine
        ElseIf Count = 1 Then
            offhook = True
            WriteCommand(1)
            Me.Button3.Text = "挂机"
            RichTextBox1.Text += "Hooking" & vbNewLine
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The result of DialOrPlay is ignored, so an on-hook line or a missing file shows no
        ' message.
        If TextBox1.Text <> "" Then DialOrPlay(TextBox1.Text)
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
    End Sub
End Class
