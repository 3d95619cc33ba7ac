' Each test opens the real Form1 under Xvfb. socat links a pseudo-terminal pair as /dev/ttyUSB0,
' which Form1 lists, and /dev/pclink-meter, held here, where the test plays the meter with
' hand-built frames. Tests pump Form1's messages while they wait, each wait with a deadline.
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly socat As Process
    Private ReadOnly meter As New SerialPort("/dev/pclink-meter")
    Private ReadOnly received As New List(Of Byte)
    Private ReadOnly form As New Form1

    Public Sub New()
        ' The raw and echo=0 options let bytes pass through unchanged and keep Form1's own writes
        ' from being echoed back to it.
        socat = Process.Start("socat", "PTY,link=/dev/ttyUSB0,raw,echo=0 PTY,link=/dev/pclink-meter,raw,echo=0")
        ' socat makes its links only after it starts, so opening the meter end or showing Form1
        ' before both exist would find no port.
        Until(Function() File.Exists("/dev/ttyUSB0") AndAlso File.Exists("/dev/pclink-meter"))
        meter.Open()
        ' Showing the form starts its port search at once, which is why the first test can read
        ' the searching status right away.
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        meter.Close()
        socat.Kill()
        socat.WaitForExit()
        ' This removes socat's links and the two plain files made by the first test; File.Delete
        ' raises no error when a file is absent.
        For Each name In {"/dev/ttyUSB0", "/dev/pclink-meter", "/dev/ttyUSB8", "/dev/ttyUSB9"}
            File.Delete(name)
        Next
    End Sub

    ' Form1 gives each listed port 3 s.
    Private Shared ReadOnly SearchSeconds As Integer = 4 * SerialPort.GetPortNames().Length + 5

    Private Sub Until(condition As Func(Of Boolean), Optional seconds As Integer = 5)
        Dim deadline = Now.AddSeconds(seconds)
        Do Until condition()
            ' The assertion inside the loop fails the test at the deadline instead of hanging it.
            Assert.True(Now < deadline, "timed out")
            ' Form1 runs on the test thread, so its timers and serial events run only while
            ' messages are pumped here.
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    ' All that Form1 has written to the meter so far, one character a byte.
    Private Function Sent() As String
        ' Drained bytes build up in received across calls, so Sent returns everything written
        ' since the last clear, not just the newest bytes.
        Do While meter.BytesToRead > 0
            received.Add(CByte(meter.ReadByte()))
        Loop
        ' Code page 28591 maps each byte to exactly one character, so string indexes line up with
        ' indexes into received.
        Return Text.Encoding.GetEncoding(28591).GetString(received.ToArray())
    End Function

    Private Function Frame(code As String, body As Byte()) As Byte()
        Return Text.Encoding.ASCII.GetBytes("&" & code).Concat(body).Concat({CByte(Asc("#"))}).ToArray()
    End Function

    Private Sub Send(code As String, body As Byte())
        Dim bytes = Frame(code, body)
        meter.Write(bytes, 0, bytes.Length)
    End Sub

    ' Once Form1 has sent its next "&CY#", it has read all that was sent before.
    Private Sub NextHandshake()
        ' Splitting on "&" gives one more piece for each frame Form1 writes, so a larger count
        ' means a new frame has arrived.
        Dim count = Sent().Split("&"c).Length
        Until(Function() Sent().Split("&"c).Length > count)
    End Sub

    Private Sub Connect()
        ' Draining first and then clearing drops handshakes from earlier in the search, so only a
        ' fresh "&CY#" counts.
        Sent()
        received.Clear()
        Until(Function() Sent().Contains("&CY#"), SearchSeconds)
        Send("SN", Text.Encoding.ASCII.GetBytes("1000000042"))
        Until(Function() form.ToolStripStatusLabel1.Text = "Connected.")
    End Sub

    Private Sub Settings(word As Integer)
        ' The settings word goes in the first two bytes, high byte first, and four zero bytes fill
        ' out the six-byte body.
        Send("PA", {CByte(word >> 8), CByte(word And 255), 0, 0, 0, 0})
        NextHandshake()
    End Sub

    ' An "SD" or "CD" frame, its four words packed as recv_data unpacks them; returns the new row.
    Private Function Record(code As String, yy%, mo%, dd%, hh%, mi%, ss%, param%, mtc%, raw%, dot%, unit%, temp%) As String()
        Dim rows = form.DataGridView1.Rows.Count
        ' For 26-12-01 09:00:ss, pH raw 900, dot 2, unit 2, temp 250, the words are 6·1024+32+9 =
        ' &H1829, 12·4096+ss = &HC0ss, &H0384 and 32768+2048+250 = &H88FA, the bytes used in the
        ' download test.
        Dim words = {(yy - 20) << 10 Or dd << 5 Or hh, mo << 12 Or mi << 6 Or ss,
                     param << 13 Or mtc << 12 Or raw, dot << 14 Or unit << 10 Or temp}
        Send(code, words.SelectMany(Function(w) {CByte(w >> 8), CByte(w And 255)}).ToArray())
        Until(Function() form.DataGridView1.Rows.Count > rows)
        ' The grid keeps its blank new-row line last, so a new record is inserted at the old count
        ' less one.
        Return Row(rows - 1)
    End Function

    Private Function Row(i As Integer) As String()
        ' An empty cell gives Nothing, which the combined-channel test expects.
        Return form.DataGridView1.Rows(i).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray()
    End Function

    <Fact>
    Public Sub OpeningSearchesEveryPortAndRefreshFindsTheMeterLater()
        Assert.Equal("Searching for the meter,please wait...", form.ToolStripStatusLabel1.Text)
        Until(Function() form.ToolStripStatusLabel1.Text.StartsWith("No find"), SearchSeconds)
        Assert.Equal("No find the connected meter,please check and press <Refresh>", form.ToolStripStatusLabel1.Text)
        ' Three handshakes reached the meter end and none got a reply, so the search ended with
        ' the port closed.
        Assert.Equal("&CY#&CY#&CY#", Sent())
        Assert.False(form.SerialPort1.IsOpen)

        ' Listed ports that can't be opened are passed over, and Refresh pressed mid-search, with a
        ' port open, starts the search over.
        File.WriteAllText("/dev/ttyUSB8", "")
        File.WriteAllText("/dev/ttyUSB9", "")
        form.btnRefresh.PerformClick()
        Assert.Equal("Searching for the meter,please wait...", form.ToolStripStatusLabel1.Text)
        Until(Function() form.SerialPort1.IsOpen, SearchSeconds)
        ' This second press comes while a port is open, and the search must begin again and then
        ' find the meter.
        form.btnRefresh.PerformClick()
        Connect()
    End Sub

    <Fact>
    Public Sub SerialReplyConnects()
        Connect()
        Assert.Equal("PC-Link(1000000042)", form.Text)
        Assert.Equal("/dev/ttyUSB0", form.SerialPort1.PortName)
        Assert.True(form.btnDownload.Enabled)
        Assert.True(form.btnSyncDT.Enabled)
        Assert.False(form.btnRefresh.Enabled)
    End Sub

    <Fact>
    Public Sub StoredRecordIsStarredAndLiveReadingIsNot()
        Connect()
        ' Raw 900 at two decimals shows as 7.00, temp 253 as 25.3, and mtc 0 as ATC; a stored
        ' record's number gets a star.
        Assert.Equal({"*0001", "2026-12-01", "9:15:30", "pH", "7.00", "pH", "25.3", "℃", "ATC"},
                     Record("SD", 26, 12, 1, 9, 15, 30, 0, 0, 900, 2, 2, 253))
        ' A live reading continues the same count, 0002, but without a star.
        Assert.Equal({"0002", "2026-12-15", "16:05:00", "Cond", "1.413", "mS/cm", "24.8", "℃", "MTC"},
                     Record("CD", 26, 12, 15, 16, 5, 0, 2, 1, 1413, 3, 4, 248))
        Assert.True(form.btnClear.Enabled)
        Assert.True(form.btnExport.Enabled)
    End Sub

    <Fact>
    Public Sub SettingsFrameChangesTheRowsThatFollow()
        Connect()
        ' CF 0, date_format 1, time_format 1, Language 1
        Settings(&H31)
        ' Temp 250 in Fahrenheit is 25.0·9/5+32 = 77.0, and 14:20:05 in twelve-hour time is
        ' 2:20:05pm.
        Assert.Equal({"*0001", "12/01/2026", "2:20:05pm", "pH", "7.00", "pH", "77.0", "℉", "Manual"},
                     Record("SD", 26, 12, 1, 14, 20, 5, 0, 1, 900, 2, 2, 250))
        ' CF 1, date_format 2, time_format 1, Language 0
        Settings(&H150)
        Assert.Equal({"*0002", "03-11-2026", "12:00:09pm", "pH", "7.00", "pH", "25.0", "℃", "ATC"},
                     Record("SD", 26, 11, 3, 12, 0, 9, 0, 0, 900, 2, 2, 250))
        Assert.Equal("9:05:00am", Record("SD", 26, 11, 3, 9, 5, 0, 0, 0, 900, 2, 2, 250)(2))
    End Sub

    <Fact>
    Public Sub PhAndMvArriveOffsetAndOnlyPhCountsForTheCombinedChannel()
        Connect()
        ' Raw 1500 at no decimals shows as -500 mV, and raw 703 at two decimals shows as 5.03 pH.
        Assert.Equal({"-500", "mV"}, Record("SD", 26, 12, 1, 9, 0, 0, 1, 0, 1500, 0, 3, 250).Skip(4).Take(2))
        Dim combinedPh = Record("SD", 26, 12, 1, 9, 0, 0, 7, 0, 703, 2, 2, 250)
        Assert.Equal({"*0002", "5.03", "pH"}, {combinedPh(0), combinedPh(4), combinedPh(5)})
        ' The combined channel's conductivity takes no number, date or time, and no offset.
        Assert.Equal({Nothing, Nothing, Nothing, "Cond", "1413", "uS/cm"}, Record("SD", 26, 12, 1, 9, 0, 0, 7, 0, 1413, 0, 5, 250).Take(6))
        ' This row gets *0003, which shows the combined conductivity row before it used up no
        ' number.
        Assert.Equal("*0003", Record("SD", 26, 12, 1, 9, 0, 0, 2, 0, 1413, 0, 5, 250)(0))
    End Sub

    <Fact>
    Public Sub DownloadAsksForTheStoredRecords()
        Connect()
        form.btnDownload.PerformClick()
        Until(Function() Sent().Contains("&RD#"))

        ' Records sent back to back arrive in one read, and a record may arrive split across reads.
        ' Each is pH 7.00 at 25.0 ℃, taken on 2026-12-01 at 9:00:ss.
        Dim stored = Function(ss As Byte) Frame("SD", {&H18, &H29, &HC0, ss, &H3, &H84, &H88, &HFA})
        ' Each frame is 3+8+1 = 12 bytes, so writing 30 of 36 splits the third frame after its
        ' sixth body byte.
        Dim bytes = stored(1).Concat(stored(2)).Concat(stored(3)).ToArray()
        meter.Write(bytes, 0, 30)
        Dim later = Now.AddMilliseconds(100)
        Until(Function() Now > later)
        meter.Write(bytes, 30, 6)
        ' Four rows means the three records plus the blank new-row line.
        Until(Function() form.DataGridView1.Rows.Count = 4)
        Assert.Equal({"*0001", "9:00:01", "*0002", "9:00:02", "*0003", "9:00:03"},
                     {0, 1, 2}.SelectMany(Function(i) {Row(i)(0), Row(i)(2)}))

        ' Once the port has closed, Download sends nothing and doesn't fail.
        form.SerialPort1.Close()
        form.btnDownload.PerformClick()
    End Sub

    <Fact>
    Public Sub SyncSendsThePcClockAsSevenBinaryBytes()
        Connect()
        Dim before = Now.AddSeconds(-1)
        form.btnSyncDT.PerformClick()
        ' A full sync frame is "&DT", seven bytes and "#", 11 in all.
        Until(Function() Sent().Contains("&DT") AndAlso Sent().Length >= Sent().IndexOf("&DT") + 11)
        Dim b = received.Skip(Sent().IndexOf("&DT")).Take(11).ToArray()
        ' The bytes after "&DT" are year less 2000, month and day, then at index 6 a weekday, then
        ' hour, minute and second.
        Dim clock = New DateTime(2000 + b(3), b(4), b(5), b(7), b(8), b(9))
        Assert.InRange(clock, before, Now)
        Assert.Equal(CInt(clock.DayOfWeek), CInt(b(6)))
        Assert.Equal(Asc("#"), CInt(b(10)))
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheTableAndNumbersAgainFromOne()
        Connect()
        Record("SD", 26, 12, 1, 9, 0, 0, 0, 0, 900, 2, 2, 250)
        Record("CD", 26, 12, 1, 9, 0, 5, 0, 0, 900, 2, 2, 250)
        form.btnClear.PerformClick()
        ' Only the blank new-row line remains.
        Assert.Equal(1, form.DataGridView1.Rows.Count)
        Assert.False(form.btnClear.Enabled)
        Assert.False(form.btnExport.Enabled)
        Assert.Equal("0001", Record("CD", 26, 12, 1, 9, 0, 10, 0, 0, 900, 2, 2, 250)(0))
        Assert.True(form.btnClear.Enabled)
    End Sub

    <Fact>
    Public Sub ExportWritesTheHeaderAndEveryRowToExcel()
        Connect()
        Record("SD", 26, 12, 1, 9, 15, 30, 0, 0, 900, 2, 2, 253)
        Record("CD", 26, 12, 15, 16, 5, 0, 1, 1, 1500, 0, 3, 248)
        Dim excel As New StringWriter
        Dim console = System.Console.Out
        ' When made visible, ExcelApplication writes the sheet to standard output, so redirecting
        ' it captures the export.
        System.Console.SetOut(excel)
        Try
            form.btnExport.PerformClick()
        Finally
            ' Restoring the writer in Finally keeps a failed export from leaving later output
            ' captured.
            System.Console.SetOut(console)
        End Try
        ' Each sheet row ends with Console.WriteLine's line feed; the second record, param 1 with
        ' raw 1500, exports as -500 mV.
        Assert.Equal(String.Join(vbTab, "Serialnumber", "Date", "Time", "Parameter", "MeasureValue", "Unit", "Temperature", "Unit", "MTC/ATC") & vbLf &
                     String.Join(vbTab, "*0001", "2026-12-01", "9:15:30", "pH", "7.00", "pH", "25.3", "℃", "ATC") & vbLf &
                     String.Join(vbTab, "0002", "2026-12-15", "16:05:00", "mV", "-500", "mV", "24.8", "℃", "MTC") & vbLf,
                     excel.ToString())
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        Connect()
        form.btnQuit.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub
End Class
