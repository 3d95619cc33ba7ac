' Stand-in for the meter, a device that is not to be had here. socat puts it on a pseudo-terminal
' (EXEC), so it talks on its standard input and output. It reads a meter file (stubs/meter.txt), one
' item a line: SN <serial>, PA <hex bytes>, DT yy mm dd hh mi ss, then any number of
' SD yy mm dd hh mi ss param mtc raw dot unit temp (stored records) and CD param mtc raw dot unit temp
' (its live reading). It answers "&CY#" with "&SN…#" and "&PA…#", "&RD#" with an "&SD…#" frame for
' each stored record, sets its clock from "&DT", and once called sends its live reading every 5 s.
Module Meter
    Private serial As String
    Private settings As Byte() = {}
    Private clock As DateTime = Now
    Private ReadOnly sinceSet As Stopwatch = Stopwatch.StartNew()
    Private ReadOnly stored As New List(Of String())
    Private live As String()
    Private called As Boolean
    Private ReadOnly output As Stream = Console.OpenStandardOutput()

    Sub Main(args As String())
        For Each line In File.ReadAllLines(args(0))
            Dim item = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If item.Length = 0 Then Continue For
            Select Case item(0)
                Case "SN" : serial = item(1)
                Case "PA"
                    Dim hex = String.Concat(item.Skip(1))
                    settings = Enumerable.Range(0, hex.Length \ 2).Select(Function(i) Convert.ToByte(hex.Substring(2 * i, 2), 16)).ToArray()
                Case "DT" : clock = ToDate(item.Skip(1).ToArray())
                Case "SD" : stored.Add(item.Skip(1).ToArray())
                Case "CD" : live = item.Skip(1).ToArray()
            End Select
        Next

        Dim liveTimer As New Threading.Timer(AddressOf SendLive, Nothing, 5000, 5000)
        Dim input = Console.OpenStandardInput()
        Do
            Dim b = input.ReadByte()
            If b < 0 Then Exit Do
            If b <> Asc("&") Then Continue Do
            Dim code = ChrW(input.ReadByte()) & ChrW(input.ReadByte())
            Select Case code
                Case "CY"
                    Send("SN", Text.Encoding.ASCII.GetBytes(serial))
                    Send("PA", settings)
                    called = True
                Case "RD"
                    For Each record In stored
                        Send("SD", Pack(ToDate(record), record.Skip(6).ToArray()))
                    Next
                Case "DT"
                    ' year-2000, month, day, weekday, hour, minute, second as binary bytes
                    Dim t(6) As Byte
                    For i = 0 To 6
                        t(i) = input.ReadByte()
                    Next
                    clock = New DateTime(2000 + t(0), t(1), t(2), t(4), t(5), t(6))
                    sinceSet.Restart()
            End Select
        Loop
    End Sub

    Private Function ToDate(f As String()) As DateTime
        Return New DateTime(2000 + CInt(f(0)), CInt(f(1)), CInt(f(2)), CInt(f(3)), CInt(f(4)), CInt(f(5)))
    End Function

    Private Sub SendLive(state As Object)
        If called AndAlso live IsNot Nothing Then Send("CD", Pack(clock + sinceSet.Elapsed, live))
    End Sub

    ' The four words as recv_data unpacks them, high byte first; reading is param mtc raw dot unit temp.
    Private Function Pack(time As DateTime, reading As String()) As Byte()
        Dim r = reading.Select(Function(s) CInt(s)).ToArray()
        Dim words = {(time.Year - 2020) << 10 Or time.Day << 5 Or time.Hour,
                     time.Month << 12 Or time.Minute << 6 Or time.Second,
                     r(0) << 13 Or r(1) << 12 Or r(2),
                     r(3) << 14 Or r(4) << 10 Or r(5)}
        Return words.SelectMany(Function(w) {CByte(w >> 8), CByte(w And 255)}).ToArray()
    End Function

    ' Each frame is written whole; the live timer's frames never land inside another.
    Private Sub Send(code As String, body As Byte())
        SyncLock output
            Dim frame = Text.Encoding.ASCII.GetBytes("&" & code).Concat(body).Concat({CByte(Asc("#"))}).ToArray()
            output.Write(frame, 0, frame.Length)
            output.Flush()
        End SyncLock
    End Sub
End Module
