' Each test drives Form1 as the program does, over the box's stand-in from stubs/, whose drive
' is a new folder holding the line.dat that the test writes. The stand-in is one box, so the
' tests stay in this one class, which xunit runs one test at a time.
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly drive As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly form As New Form1

    Public Sub New()
        Directory.CreateDirectory(drive)
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        If form.mythread IsNot Nothing AndAlso Not form.mythread.Join(5000) Then form.mythread.Abort()
        Directory.Delete(drive, True)
    End Sub

    Private Function Find(Of T As Control)(name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Function Log() As String
        Return Find(Of RichTextBox)("RichTextBox1").Text
    End Function

    Private Function Played() As Byte()
        Return File.ReadAllBytes(Path.Combine(drive, "play.dat"))
    End Function

    ' Pumps the form's messages, as Application.Run does, until done() or the time is out.
    Private Shared Function WaitFor(done As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim timeOut = DateTime.Now.AddSeconds(seconds)
        Do Until done() OrElse DateTime.Now > timeOut
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return done()
    End Function

    ' A 64-byte block of the line: byte 0 is 0 on the blocks the program takes, byte 1 the
    ' level, byte 2 an event code and bytes 16-31 the caller's number.
    Private Shared Function Block(level As Byte, Optional code As Char = Nothing, Optional number As String = "", Optional first As Byte = 0) As Byte()
        Dim b(63) As Byte
        b(0) = first : b(1) = level : b(2) = CByte(AscW(code))
        System.Text.Encoding.ASCII.GetBytes(number).CopyTo(b, 16)
        Return b
    End Function

    Private Shared Function Quiet(blocks As Integer) As Byte()
        Return Enumerable.Repeat(Block(0), blocks).SelectMany(Function(b) b).ToArray()
    End Function

    ' An idle line for the given count of the program's 512-byte reads.
    Private Shared Function Idle(reads As Integer) As Byte()
        Return Enumerable.Repeat(CByte(&H80), reads * 512).ToArray()
    End Function

    Private Sub Connect(ParamArray line As Byte()())
        File.WriteAllBytes(Path.Combine(drive, "line.dat"), line.SelectMany(Function(b) b).ToArray())
        Find(Of TextBox)("TextBox2").Text = drive
        Find(Of Button)("Button1").PerformClick()
    End Sub

    Private Sub HookAndPlay(digitsOrFile As String)
        Find(Of Button)("Button3").PerformClick()
        Find(Of TextBox)("TextBox1").Text = digitsOrFile
        Find(Of Button)("Button2").PerformClick()
    End Sub

    ' Whether the two strongest DTMF frequencies of the 1000 samples at start are low and high.
    Private Shared Function Tone(sound As Byte(), start As Integer, low As Integer, high As Integer) As Boolean
        Dim power As New Dictionary(Of Integer, Double)
        For Each f In {697, 770, 852, 941, 1209, 1336, 1477, 1633}
            Dim k = 2 * Math.Cos(2 * Math.PI * f / 8000), s1 = 0.0, s2 = 0.0
            For i = start To start + 999
                Dim s0 = sound(i) - 128 + k * s1 - s2
                s2 = s1 : s1 = s0
            Next
            power(f) = s1 * s1 + s2 * s2 - k * s1 * s2
        Next
        Dim strongest = power.OrderByDescending(Function(p) p.Value).Take(2).Select(Function(p) p.Key)
        Return strongest.Contains(low) AndAlso strongest.Contains(high)
    End Function

    <Fact>
    Public Sub StartOpensTheMainWindow()
        Dim seen As String = Nothing
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler closer.Tick, Sub()
                                    closer.Stop()
                                    Dim main = Application.OpenForms.OfType(Of Form1)().First(Function(f) f IsNot form)
                                    seen = main.Controls.Find("TextBox2", True)(0).Text & " " & main.Controls.Find("Button1", True)(0).Text
                                    main.Close()
                                End Sub
        closer.Start()
        GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, Nothing)
        Assert.Equal("H: 测试", seen)
    End Sub

    <Fact>
    Public Sub ConnectShowsThePanelOnlyForTheBoxDrive()
        Find(Of TextBox)("TextBox2").Text = Path.Combine(drive, "missing")
        Find(Of Button)("Button1").PerformClick()
        Assert.False(Find(Of Panel)("Panel1").Visible)
        Assert.True(Find(Of Button)("Button1").Enabled)
        Assert.Equal("", Log())

        Connect()
        Assert.True(Find(Of Panel)("Panel1").Visible)
        Assert.False(Find(Of Button)("Button1").Enabled)
        Assert.StartsWith("检测到录音盒！", Log())
        ' The reader thread runs until the window closes.
        Assert.True(form.mythread.IsAlive)
        form.Close()
        Assert.True(form.mythread.Join(5000))
    End Sub

    <Fact>
    Public Sub LineMonitorLogsTheBoxEventsOfTakenBlocks()
        Connect(Block(0, "3"c, "999", first:=1), Idle(5), Block(0, "5"c), Idle(5), Block(0, "3"c, "13812345678"), Idle(5),
                Block(0, "4"c, "7"), Idle(5), Block(0, "6"c), Idle(5))
        Assert.True(WaitFor(Function() Log().Contains("结束振铃")))
        Dim events = {"振铃 ", "来电：13812345678", "按键：", "结束振铃 "}.Select(Function(e) Log().IndexOf(e)).ToArray()
        Assert.DoesNotContain(-1, events)
        Assert.Equal(events.OrderBy(Function(i) i), events)
        Assert.DoesNotContain("999", Log())
    End Sub

    <Fact>
    Public Sub StatusBarShowsDeviceTimeAndLineVoltage()
        Dim clock = Diagnostics.Stopwatch.StartNew(), ahead = False
        Connect()
        Dim strip = Find(Of StatusStrip)("StatusStrip1")
        Dim seconds = Function()
                          Dim m = Text.RegularExpressions.Regex.Match(strip.Items(0).Text, "(\d+):(\d+)$")
                          Dim shown = If(m.Success, CInt(m.Groups(1).Value) * 60 + CInt(m.Groups(2).Value), -1)
                          ahead = ahead OrElse shown > clock.Elapsed.TotalSeconds
                          Return shown
                      End Function
        ' Half a minute on, the box's clock still reads 0 whole minutes, and whole seconds are
        ' never shown before they have passed.
        Assert.True(WaitFor(Function() seconds() >= 31, 40))
        Assert.False(ahead)
        Assert.Matches("^设备时间:  0:3\d$", strip.Items(0).Text)
        Assert.Equal("通道线路电压:  48", strip.Items(1).Text)
    End Sub

    <Fact>
    Public Sub RecordingShowsWhileTheLineIsLoud()
        Dim recording = Find(Of Label)("Label4")
        Connect(Block(50), Idle(5), Quiet(101))
        Assert.True(WaitFor(Function() recording.Visible))
        Assert.True(WaitFor(Function() Not recording.Visible))
    End Sub

    <Fact>
    Public Sub RecordingStartsAbove10AndStopsAfterMoreThan100QuietBlocksInARow()
        ' The events show how far the line was read. A block at level 10 starts no recording
        ' and breaks a row of quiet blocks.
        Dim recording = Find(Of Label)("Label4")
        Connect(Block(10, "6"c), Idle(8), Block(50), Idle(8), Quiet(100), Block(10), Quiet(99), Block(0, "4"c), Idle(8), Block(0), Idle(5))
        Assert.True(WaitFor(Function() Log().Contains("结束振铃")))
        Assert.False(recording.Visible)
        Assert.True(WaitFor(Function() Log().Contains("按键：")))
        Assert.True(recording.Visible)
        Assert.True(WaitFor(Function() Not recording.Visible))
    End Sub

    <Fact>
    Public Sub HookSendsTheCommandAndTogglesTheButton()
        Connect()
        Dim hook = Find(Of Button)("Button3"), voltage = Find(Of StatusStrip)("StatusStrip1").Items(1)
        hook.PerformClick()
        Assert.Equal("挂机", hook.Text)
        Assert.Contains("Hooking", Log())
        Assert.True(WaitFor(Function() voltage.Text.EndsWith(" 8")))

        hook.PerformClick()
        Assert.Equal("摘机", hook.Text)
        Assert.Contains("Hanging", Log())
        Assert.True(WaitFor(Function() voltage.Text.EndsWith("48")))
    End Sub

    <Fact>
    Public Sub DialPlaysTheTonesOfTheDigits()
        ' The line rings while the tones play, and the ring is still logged.
        Connect(Idle(3), Block(0, "5"c))
        HookAndPlay("19")
        Assert.True(WaitFor(Function() Played().Length >= 3000))
        Assert.True(WaitFor(Function() Log().Contains("振铃 ")))
        Dim sound = Played()
        Assert.True(Tone(sound, 0, 697, 1209))
        Assert.All(sound.Skip(1000).Take(500), Sub(b) Assert.Equal(64, b))
        Assert.True(Tone(sound, 1500, 852, 1477))
    End Sub

    <Fact>
    Public Sub DialNeedsTheLineOffHookAndANumber()
        Connect()
        Find(Of TextBox)("TextBox1").Text = "19"
        Find(Of Button)("Button2").PerformClick()
        HookAndPlay("")
        WaitFor(Function() False, 1)
        Assert.Empty(Played())
    End Sub

    <Fact>
    Public Sub PlayFileSendsItsBytesRaisedBy64()
        Dim sound = Enumerable.Range(0, 1500).Select(Function(i) CByte(i Mod 256)).ToArray()
        Dim name = Path.Combine(drive, "hello.wav")
        File.WriteAllBytes(name, sound)
        Connect()
        ' A name that is neither a number nor a file plays nothing.
        HookAndPlay(name & ".missing")
        Find(Of TextBox)("TextBox1").Text = name
        Find(Of Button)("Button2").PerformClick()
        Assert.True(WaitFor(Function() Played().Length >= 1500))
        Assert.Equal(sound.Select(Function(b) CByte(Math.Min(255, b + 64))), Played().Take(1500))
    End Sub
End Class
