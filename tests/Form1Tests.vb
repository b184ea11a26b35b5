' Form1 as the program shows it, on a serial line made of a socat pty pair: the program's end is
' linked under /dev/ttyUSB*, the far end is written by the test or by the logger stand-in.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Runs Form1 under xUnit with a live message loop: each test gets a freshly shown form, builds
    ''' a serial line with socat when it needs one, and drives the form by finding controls by name
    ''' and clicking them. Every process a test starts is kept in started so that Dispose can kill
    ''' it after the form is closed. Until pumps Application.DoEvents so timers and port events
    ''' reach the form while a test waits, and ClickAndAnswer answers the modal window a click
    ''' opens. Connect must precede a search, and SearchWithLoggers runs Launcher.exe --loggers on
    ''' the far end and collects the lines it echoes to stderr.
    ''' </summary>
    Private Const Port As String = "/dev/ttyUSB90"
    Private Const FarEnd As String = "/tmp/xbee-test-far"
    Private ReadOnly form As Form1
    Private ReadOnly started As New List(Of Process)

    ''' <summary>
    ''' Runs once for the class; the form runs in this process rather than through Launcher.exe, so
    ''' the DataReceived pump thread is started here, once for all tests.
    ''' </summary>
    Shared Sub New()
        DataReceivedPump.Start()
    End Sub

    Public Sub New()
        ' Relative file paths used during a test resolve against the folder the test assembly was
        ' loaded from.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        form = New Form1()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        For Each process In started
            ' Waiting for both kill and the process to exit means the next test, which reuses the
            ' same Port and FarEnd paths, starts only after these processes have gone.
            Diagnostics.Process.Start("kill", CStr(process.Id)).WaitForExit()
            process.WaitForExit()
        Next
    End Sub

    Private Function Find(Of T As Control)(name As String) As T
        ' Searches nested controls too; a missing name throws on the (0) index, and a wrong type
        ' throws in CType.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ' Runs the form's message loop until the condition holds or the time is up.
    Private Shared Function Until(condition As Func(Of Boolean), seconds As Double) As Boolean
        Dim clock = Stopwatch.StartNew()
        ' Until(Function() False, n) never succeeds, so it simply keeps the form's messages
        ' flowing for n seconds.
        Do Until condition() OrElse clock.Elapsed.TotalSeconds > seconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' Rechecking here counts a condition that became true just as time ran out.
        Return condition()
    End Function

    Private Function Start(file As String, arguments As String) As Process
        ' Standard error can only be redirected with UseShellExecute off; SearchWithLoggers reads
        ' it.
        Dim info As New ProcessStartInfo(file, arguments) With {.UseShellExecute = False, .RedirectStandardError = True}
        Dim process = Diagnostics.Process.Start(info)
        started.Add(process)
        Return process
    End Function

    Private Function MakeSerialLine() As Process
        ' raw,echo=0 passes bytes unchanged and sends nothing back to the writer.
        Dim socat = Start("socat", $"pty,link={Port},raw,echo=0 pty,link={FarEnd},raw,echo=0")
        Assert.True(Until(Function() File.Exists(Port) AndAlso File.Exists(FarEnd), 5))
        ' After the links exist, the form's own port list still needs time to list the new port.
        Assert.True(Until(Function() Find(Of ComboBox)("cbxPortNo").Items.Contains(Port), 2))
        Return socat
    End Function

    ' Clicks the button while a timer hands the first window that the click opens to answer.
    Private Sub ClickAndAnswer(button As String, answer As Action(Of Form))
        Dim poll As New Timer With {.Interval = 200}
        AddHandler poll.Tick, Sub()
                                  ' PerformClick blocks until the opened window closes, but this
                                  ' timer keeps ticking on the UI thread during that window's
                                  ' modal loop; stopping the timer first keeps answer from running
                                  ' twice.
                                  Dim opened = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(window) window IsNot form)
                                  If opened Is Nothing Then Return
                                  poll.Stop()
                                  answer(opened)
                              End Sub
        poll.Start()
        Find(Of Button)(button).PerformClick()
        poll.Dispose()
    End Sub

    Private Sub Connect()
        MakeSerialLine()
        Find(Of ComboBox)("cbxPortNo").SelectedItem = Port
        Find(Of Button)("btnConnect").PerformClick()
    End Sub

    <Fact>
    Public Sub StartFillsEachLoggersSettingsFromInitCfg()
        Dim table = Find(Of ListView)("lvwComm")
        Assert.Equal(8, table.Items.Count)
        For row = 0 To 7
            For logger = 1 To 3
                ' Column 0 is not a logger; logger 2 on row 3 expects "000023".
                Assert.Equal("0000" & logger & (row + 1), table.Items(row).SubItems(logger).Text)
            Next
        Next
    End Sub

    <Fact>
    Public Sub PortListShowsANewPortAndIsRebuiltOnlyWhenThePortsChange()
        Dim socat = MakeSerialLine()
        Dim ports = Find(Of ComboBox)("cbxPortNo")
        ' The new port is selected as soon as it is listed; clearing the selection and pumping for
        ' a second shows the list is not rebuilt, which would select it again, while the ports
        ' stay the same.
        Assert.Equal(0, ports.SelectedIndex)

        ports.SelectedIndex = -1
        Until(Function() False, 1)
        Assert.Equal(-1, ports.SelectedIndex)

        Diagnostics.Process.Start("kill", CStr(socat.Id)).WaitForExit()
        Assert.True(Until(Function() Not ports.Items.Contains(Port), 2))
    End Sub

    <Fact>
    Public Sub ConnectOpensThePortAndAppendsWhatItReceives()
        Connect()
        Assert.True(Find(Of GroupBox)("cbxSetting").Enabled)
        Assert.False(Find(Of Button)("btnConnect").Enabled)
        Assert.False(Find(Of ComboBox)("cbxPortNo").Enabled)

        ' The pump turns these bytes arriving on the program's end into a DataReceived event.
        Using writer As New StreamWriter(New FileStream(FarEnd, FileMode.Open, FileAccess.Write, FileShare.ReadWrite))
            writer.Write("@1 from the far end" & vbCrLf)
        End Using
        Dim received = Find(Of TextBox)("tbxDataReceived")
        Assert.True(Until(Function() received.Text.Contains("@1 from the far end"), 2))
    End Sub

    <Fact>
    Public Sub ConnectWithNoPortSelectedWarnsAndLeavesTheControlsAsTheyWere()
        MakeSerialLine()
        Find(Of ComboBox)("cbxPortNo").SelectedIndex = -1
        Dim title = ""
        ClickAndAnswer("btnConnect", Sub(box)
                                         title = box.Text
                                         box.Close()
                                     End Sub)
        Assert.Equal("ERROR", title)
        Assert.True(Find(Of Button)("btnConnect").Enabled)
        Assert.False(Find(Of GroupBox)("cbxSetting").Enabled)
    End Sub

    ' Connects, starts the logger stand-in and searches at a 5 s rate; returns what the loggers hear.
    Private Function SearchWithLoggers() As Concurrent.ConcurrentQueue(Of String)
        Connect()
        Dim loggers = Start("mono", "Launcher.exe --loggers " & FarEnd)
        Dim heard As New Concurrent.ConcurrentQueue(Of String)
        ' Each stderr line is one line the loggers got from the form; the handler runs off the UI
        ' thread, hence the concurrent queue.
        AddHandler loggers.ErrorDataReceived, Sub(sender, e) If e.Data IsNot Nothing Then heard.Enqueue(e.Data)
        loggers.BeginErrorReadLine()
        Find(Of NumericUpDown)("nudSampTime").Value = 5
        Find(Of Button)("btnSearch").PerformClick()
        Return heard
    End Function

    Private Function FirstRowFilled(data As ListView) As Boolean
        ' Twelve columns are three loggers of four fields each, so every logger must have
        ' answered.
        Return Until(Function() data.Items.Count > 0 AndAlso
                         Enumerable.Range(1, 12).All(Function(column) data.Items(0).SubItems(column).Text <> ""), 8)
    End Function

    <Fact>
    Public Sub SearchFindsTheLoggersAndLogsEachOnesReadingsIntoItsColumns()
        Dim heard = SearchWithLoggers()
        Assert.True(Until(Function() {"cbxNo1", "cbxNo2", "cbxNo3"}.All(Function(name) Find(Of CheckBox)(name).Checked), 4))
        Dim data = Find(Of ListView)("lvwData")
        Assert.True(FirstRowFilled(data))
        ' Logger n's fields sit in columns 4n-3 to 4n; logger 2's first reading shows "200001" in
        ' column 8.
        For logger = 1 To 3
            ' The stand-in's fourth field starts with its logger number.
            Assert.StartsWith(CStr(logger), data.Items(0).SubItems(logger * 4).Text)
        Next
        ' A four-character line "@n" plus two hex digits is a timing adjustment, so the form must
        ' have sent at least one.
        Assert.Contains(heard, Function(line) Text.RegularExpressions.Regex.IsMatch(line, "^@[123][0-9A-F]{2}$"))
    End Sub

    <Fact>
    Public Sub StopEndsLoggingAndEnablesSearchAndSave()
        Connect()
        Find(Of NumericUpDown)("nudSampTime").Value = 5
        Find(Of Button)("btnSearch").PerformClick()
        Dim data = Find(Of ListView)("lvwData")
        Assert.True(Until(Function() data.Items.Count > 0, 5))

        Find(Of Button)("btnStop").PerformClick()
        ' Waiting longer than the 5 s period shows that no second row arrives after Stop.
        Until(Function() False, 5.5)
        Assert.Equal(1, data.Items.Count)
        Assert.True(Find(Of Button)("btnSearch").Enabled)
        Assert.True(Find(Of Button)("btnDataSave").Enabled)
        Assert.False(Find(Of Button)("btnStop").Enabled)
    End Sub

    <Fact>
    Public Sub SaveWritesEveryLoggersColumnsOfEachRow()
        SearchWithLoggers()
        Dim data = Find(Of ListView)("lvwData")
        Assert.True(FirstRowFilled(data))
        Find(Of Button)("btnStop").PerformClick()

        Dim saved = Path.Combine(Path.GetTempPath(), "xbee-test-save.csv")
        File.Delete(saved)
        ClickAndAnswer("btnDataSave", Sub(dialog)
                                          ' The save dialog's file-name box is the combo box whose
                                          ' text starts with WLG.
                                          Dim name = dialog.Controls.OfType(Of ComboBox).First(Function(box) box.Text.StartsWith("WLG"))
                                          name.Text = saved
                                          dialog.AcceptButton.PerformClick()
                                      End Sub)
        ' Every field is quoted and followed by a comma, the last one included, as in "a","b",.
        Dim row = Enumerable.Range(1, 12).Select(Function(column) """" & data.Items(0).SubItems(column).Text & """,")
        Assert.Equal(String.Concat(row), File.ReadAllLines(saved)(0))
    End Sub
End Class
