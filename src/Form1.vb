Imports System.IO.Ports

''' <summary>
''' Finds the meter by opening each listed serial port in turn and sending "&amp;CY#". Timer1 (1 s)
''' drives the handshake and timeouts, and Timer2 (10 ms) polls for replies.
''' </summary>
Public Class Form1
    Private ComX As Integer    '已选串口的索引
    Private ComCT As Integer    '串口通信计数，多次发&CY都没有回应认为电脑与表之间通信出错.
    Private strTxd As String    '串口发送缓冲区
    Private ComStage As Byte    '串口通信状态 0-无会话(未通信),1-会话中(已发&CY握手但未回应),2-已建立会话(通信正常);

    Private strSN As String     '表SerialNumber
    Private bRxBuf() As Byte = {}   '通信字节缓冲区
    Private DataType As Byte    '当前记录数据类型:0-static; 1-realtime;
    Private SN As Integer      '当前记录的序号 Serial Number
    Private hold_en As Byte
    Private CF As Byte
    Private Language As Byte
    Private date_format, time_format As Byte

    Private TS As Integer
    Private pH_buf, pH_dot As Byte
    Private cell, cond_sol As Byte, tcc As Integer
    Private tref, tds As Integer

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        DataGridView1.Rows.Clear()
        ' Resetting SN to 1 lets the next numbered row re-enable Clear and Export.
        SN = 1
        btnExport.Enabled = False
        btnClear.Enabled = False
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        If SerialPort1.IsOpen = True Then
            SerialPort1.Write("&RD#")
        End If
    End Sub

    Private Sub btnSyncDT_Click(sender As Object, e As EventArgs) Handles btnSyncDT.Click
        Dim bVal(0 To 10) As Byte
        Dim dtm As DateTime

        dtm = Now()
        bVal(0) = Asc("&")
        bVal(1) = Asc("D")
        bVal(2) = Asc("T")
        ' Fields go out as raw binary bytes, not ASCII digits. The year is sent as an offset from
        ' 2000, and DayOfWeek counts Sunday as 0.
        bVal(3) = dtm.Date.Year - 2000
        bVal(4) = dtm.Date.Month
        bVal(5) = dtm.Date.Day
        bVal(6) = dtm.Date.DayOfWeek
        bVal(7) = dtm.TimeOfDay.Hours
        bVal(8) = dtm.TimeOfDay.Minutes
        bVal(9) = dtm.TimeOfDay.Seconds
        bVal(10) = Asc("#")

        If SerialPort1.IsOpen = True Then
            SerialPort1.Write(bVal, 0, 11)
        End If
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        Dim oExcel, oBook, oSheet As Object
        Dim i, rc As Integer

        oExcel = CreateObject("Excel.Application")
        oBook = oExcel.Workbooks.Add
        oSheet = oBook.Worksheets(1)

        '创建表头
        oExcel.Cells(1, 1) = "Serialnumber"
        oExcel.Cells(1, 2) = "Date"
        oExcel.Cells(1, 3) = "Time"
        oExcel.Cells(1, 4) = "Parameter"
        oExcel.Cells(1, 5) = "MeasureValue"
        oExcel.Cells(1, 6) = "Unit"
        oExcel.Cells(1, 7) = "Temperature"
        oExcel.Cells(1, 8) = "Unit"
        oExcel.Cells(1, 9) = "MTC/ATC"

        rc = DataGridView1.Rows.Count
        ' The last grid row is the new-record placeholder, so it is skipped. Data rows start at
        ' Excel row 2, under the header.
        For i = 0 To rc - 2
            oExcel.Cells(i + 2, 1) = DataGridView1.Rows(i).Cells(0).Value
            oExcel.Cells(i + 2, 2) = DataGridView1.Rows(i).Cells(1).Value
            oExcel.Cells(i + 2, 3) = DataGridView1.Rows(i).Cells(2).Value
            oExcel.Cells(i + 2, 4) = DataGridView1.Rows(i).Cells(3).Value
            oExcel.Cells(i + 2, 5) = DataGridView1.Rows(i).Cells(4).Value
            oExcel.Cells(i + 2, 6) = DataGridView1.Rows(i).Cells(5).Value
            oExcel.Cells(i + 2, 7) = DataGridView1.Rows(i).Cells(6).Value
            oExcel.Cells(i + 2, 8) = DataGridView1.Rows(i).Cells(7).Value
            oExcel.Cells(i + 2, 9) = DataGridView1.Rows(i).Cells(8).Value
        Next

        oExcel.Visible = True
    End Sub


    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If ComStage = 1 Then    '已发&CY等待回应
            '会话中 timer1计数器，若超时没有回应则认为没有连接电脑与表正常不能
            ComCT = ComCT + 1
            ' Three 1 s ticks without an SN reply mean there is no meter on this port. The port is
            ' closed and the next listed one tried, with ComStage staying 1.
            If ComCT > 2 Then
                Timer1.Enabled = False
                Timer2.Enabled = False
                SerialPort1.Close()
                ComX += 1
                If ComX < ComboBox1.Items.Count Then    '未到结尾,继续尝试下一个串口
                    ComboBox1.Text = CStr(ComboBox1.Items(ComX))
                    SerialPort1.PortName = ComboBox1.Text
                    Timer1.Enabled = True
                    Timer2.Enabled = True

                    strTxd = "&CY#"
                    Try
                        SerialPort1.Open()
                    Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IO.IOException
                        Timer2.Enabled = False    ' Timer1 still moves on to the next port after 3 s
                    End Try
                    ComCT = 0
                Else
                    ToolStripStatusLabel1.Text = "No find the connected meter,please check and press <Refresh>"
                End If
            End If

        ElseIf ComStage = 2 Then    '已建立会话
            ' Once the port has closed, both timers stop, polling ends and Refresh takes the place of
            ' Download and Sync.
            If SerialPort1.IsOpen = False Then    '串口已断开
                Timer1.Enabled = False
                Timer2.Enabled = False
                btnRefresh.Enabled = True
                btnDownload.Enabled = False
                btnSyncDT.Enabled = False
            End If

        End If

        ' Every tick re-sends strTxd, so "&CY#" repeats both as the handshake and as a keep-alive
        ' once the session is up.
        If SerialPort1.IsOpen = True Then
            SerialPort1.Write(strTxd)
            strTxd = "&CY#"
        End If
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Dim i, bc As Integer

        ' Bytes gather in bRxBuf across ticks, and any before a frame's "&" are dropped. Each tick
        ' takes the first whole frame, which ends at the first "#" after the last byte that its
        ' reader takes: byte 13 for SN, 11 for CD and SD, and for PA 9, 11 or 13 by the meter type,
        ' as in Recv_Para.
        bc = SerialPort1.BytesToRead
        ReDim Preserve bRxBuf(bRxBuf.Length + bc - 1)
        For i = bRxBuf.Length - bc To bRxBuf.Length - 1
            bRxBuf(i) = SerialPort1.ReadByte
        Next
        i = Array.IndexOf(bRxBuf, CByte(Asc("&")))
        bRxBuf = bRxBuf.Skip(If(i < 0, bRxBuf.Length, i)).ToArray()
        Select Case Mid(System.Text.Encoding.ASCII.GetString(bRxBuf.Take(3).ToArray()), 2, 2)
            Case "SN"
                i = 13
            Case "CD", "SD"
                i = 11
            Case "PA"
                i = If(Mid(strSN, 1, 2) = "11", 11, If(Mid(strSN, 1, 2) = "12", 13, 9))
            Case Else
                i = 3
        End Select
        bc = Array.IndexOf(bRxBuf, CByte(Asc("#")), Math.Min(i, bRxBuf.Length)) + 1
        ' Indexes run from 1 to bc, so bVal(1) is the frame's first byte and bytes 2–3 carry the
        ' two-letter reply code.
        Dim bVal(Math.Max(bc, 13)) As Byte

        If bc > 0 Then
            For i = 1 To bc
                bVal(i) = bRxBuf(i - 1)
            Next
            bRxBuf = bRxBuf.Skip(bc).ToArray()
        Else
            Exit Sub
        End If

        ' Bytes 4–13 hold the meter serial, whose first two characters later choose the channel
        ' layout in Recv_Para.
        If bVal(2) = 83 And bVal(3) = 78 Then  'SN 回应
            strSN = ""
            For i = 4 To 13
                strSN = strSN & Chr(bVal(i))
            Next
            Me.Text = "PC-Link(" + strSN + ")"

            ComCT = 0
            ComStage = 2    '已建立会话

            btnRefresh.Enabled = False
            ToolStripStatusLabel1.Text = "Connected."
            btnDownload.Enabled = True
            btnSyncDT.Enabled = True

        ElseIf bVal(2) = 67 And bVal(3) = 68 Then  'CD 所有实时数据
            DataType = 1
            recv_data(bVal)

        ElseIf bVal(2) = 83 And bVal(3) = 68 Then  'SD 有效的静态数据
            DataType = 0
            recv_data(bVal)

        ElseIf bVal(2) = 80 And bVal(3) = 65 Then  'PA 所有参数配置
            Recv_Para(bVal)

        ElseIf bVal(2) = 67 And bVal(3) = 80 Then   'CP 酸碱校正状态
            Recv_PhCal(bVal)

        ElseIf bVal(2) = 67 And bVal(3) = 67 Then   '电导校正状态
            Recv_CondCal(bVal)

        End If

    End Sub

    Private Sub Recv_CondCal(ByVal buf() As Byte)

    End Sub

    Private Sub Recv_PhCal(ByVal buf() As Byte)

    End Sub

    Private Sub Recv_Para(ByVal buf() As Byte)
        Dim bTmp As Integer
        Dim sType As String
        Dim i As Byte

        ' Word 4–5 holds hold_en in bits 9 and up, CF in bit 8, date_format in bits 5–7,
        ' time_format in bit 4 and Language in bits 0–3. For example, 801 gives hold_en 1, CF 1,
        ' date_format 1, time_format 0 and Language 1.
        bTmp = buf(4) * 256 + buf(5)
        If bTmp < 0 Then bTmp += 65536
        hold_en = bTmp \ (2 ^ 9)
        bTmp = bTmp Mod (2 ^ 9)
        CF = bTmp \ (2 ^ 8)
        bTmp = bTmp Mod (2 ^ 8)
        date_format = bTmp \ (2 ^ 5)
        bTmp = bTmp Mod (2 ^ 5)
        time_format = bTmp \ (2 ^ 4)
        Language = bTmp Mod (2 ^ 4)

        bTmp = buf(6) * 256 + buf(7)
        If bTmp < 0 Then bTmp += 65536
        TS = bTmp

        ' Serials starting "10" or "12" carry pH settings in bytes 8–9, with pH_buf in the upper
        ' bits and pH_dot in the low 4 bits. Conductivity settings start at byte 8 for "11" and at
        ' byte 10 for "12".
        sType = Mid(strSN, 1, 2)
        If sType = "10" Or sType = "12" Then                ' pH专用通道:ph slope & buf
            bTmp = buf(8) * 256 + buf(9)
            If bTmp < 0 Then bTmp += 65536
            pH_buf = bTmp \ (2 ^ 4)
            pH_dot = bTmp Mod (2 ^ 4)
        End If

        If sType = "11" Then                                ' 电导专用通道:cell & cond_sol & tcc
            i = 8
        ElseIf sType = "12" Then                            ' Salt通道:cell & cond_sol & tcc, tref & tds reserved
            i = 10
        End If

        ' In the first word, cell is the top 4 bits, cond_sol bits 10–11 and tcc the low 10 bits.
        ' In the next word, tref is the top bits and tds the low 7 bits.
        If sType = "11" Or sType = "12" Then
            bTmp = buf(i) * 256 + buf(i + 1)
            If bTmp < 0 Then bTmp += 65536
            cell = bTmp \ (2 ^ 12)
            bTmp = bTmp Mod (2 ^ 12)
            cond_sol = bTmp \ (2 ^ 10)
            tcc = bTmp Mod (2 ^ 10)

            bTmp = buf(i + 2) * 256 + buf(i + 3)
            If bTmp < 0 Then bTmp += 65536
            tref = bTmp \ (2 ^ 7)
            tds = bTmp Mod (2 ^ 7)
        End If


    End Sub

    Private Sub recv_data(ByVal buf() As Byte)
        Dim bTmp As Integer
        Dim dtMonth, dtYear, dtDay, dtMTC, dtUnit1, dtDot As Byte
        Dim dtParam, dtSecond, dtMinute, dtHour, dtValue, dtTemp As Integer
        Dim dtSym As String
        Dim rowI As Integer
        Dim SerString As String
        Dim DTString As String

        ' Word 4–5 holds the two-digit year in the top 6 bits once 20 is added, the day in bits
        ' 5–9, and the hour in bits 0–4.
        bTmp = buf(4) * 256 + buf(5)
        If bTmp < 0 Then bTmp += 65536
        dtYear = bTmp \ (2 ^ 10) + 20
        bTmp = bTmp Mod (2 ^ 10)
        dtDay = bTmp \ (2 ^ 5)
        dtHour = bTmp Mod (2 ^ 5)

        ' Word 6–7 holds the month in the top 4 bits, the minutes in bits 6–11 and the seconds in
        ' bits 0–5.
        bTmp = buf(6) * 256 + buf(7)
        If bTmp < 0 Then bTmp += 65536
        dtMonth = bTmp \ (2 ^ 12)
        bTmp = bTmp Mod (2 ^ 12)
        dtMinute = bTmp \ (2 ^ 6)
        dtSecond = bTmp Mod (2 ^ 6)

        ' Word 8–9 holds the parameter code in the top 3 bits, dtMTC (1 = MTC) in bit 12, and
        ' dtValue, the raw reading, in the low 12 bits.
        bTmp = buf(8) * 256 + buf(9)
        If bTmp < 0 Then bTmp += 65536
        dtParam = bTmp \ (2 ^ 13)
        bTmp = bTmp Mod (2 ^ 13)
        dtMTC = bTmp \ (2 ^ 12)
        dtValue = bTmp Mod (2 ^ 12)

        ' Word 10–11 holds dtDot (the decimal places) in the top 2 bits, dtUnit1 in bits 10–13,
        ' and dtTemp, the temperature in tenths of ℃, in the low 10 bits.
        bTmp = buf(10) * 256 + buf(11)
        If bTmp < 0 Then bTmp += 65536
        dtDot = bTmp \ (2 ^ 14)
        bTmp = bTmp Mod (2 ^ 14)
        dtUnit1 = bTmp \ (2 ^ 10)
        dtTemp = bTmp Mod (2 ^ 10)

        ' And binds tighter than Or, so this reads dtParam = 0 Or (dtParam = 7 And dtUnit1 = 2). pH
        ' and mV arrive offset so that negatives fit: a raw pH of 900 with dtDot 2 becomes 700,
        ' shown as 7.00, and a raw mV of 1500 with dtDot 0 becomes -500.
        If dtParam = 0 Or dtParam = 7 And dtUnit1 = 2 Then  'pH
            dtValue -= 200
        ElseIf dtParam = 1 Then  'mV
            dtValue -= 2000
        End If

        rowI = DataGridView1.Rows.Add()
        DataGridView1.CurrentCell = DataGridView1.Rows(rowI).Cells(0)


        If DataType = 0 Then
            SerString = "*"
        Else
            SerString = ""
        End If

        ' Only these rows take a serial number and date/time; other rows keep those cells empty.
        ' Static ("SD") records get a "*" prefix.
        If dtParam < 7 Or dtParam = 7 And dtUnit1 = 2 Then
            DataGridView1.Rows(rowI).Cells(0).Value = SerString + Format(SN, "0000")
            ' SN 1 means the table was empty, so the first numbered row enables Clear and Export.
            If SN = 1 Then
                btnClear.Enabled = True
                btnExport.Enabled = True
            End If
            SN += 1

            ' Format "0000" covers four digits, so numbers past 9999 widen.
            If SN > 9999 Then
                MsgBox("Too much data,please firstly clear or export!")
            End If
        End If

        If dtParam < 7 Or dtParam = 7 And dtUnit1 = 2 Then  '只有在pH和Cond和pH&Cond情况下才有Date&Time输出
            If Language = 0 Then
                dtSym = "-"
            Else
                dtSym = "/"
            End If
            If date_format = 0 Then
                DTString = "20" + Format(dtYear, "00") + dtSym + Format(dtMonth, "00") + dtSym + Format(dtDay, "00")
            ElseIf date_format = 1 Then
                DTString = Format(dtMonth, "00") + dtSym + Format(dtDay, "00") + dtSym + "20" + Format(dtYear, "00")
            Else
                DTString = Format(dtDay, "00") + dtSym + Format(dtMonth, "00") + dtSym + "20" + Format(dtYear, "00")
            End If
            DataGridView1.Rows(rowI).Cells(1).Value = DTString

            If time_format = 0 Then
                DTString = dtHour & ":" & Format(dtMinute, "00") & ":" & Format(dtSecond, "00")
            Else
                ' Hour 0 shows as 12 and hours 13–23 drop 12, while 12 stays 12 and takes "pm".
                If dtHour = 0 Then
                    dtSym = 12
                ElseIf dtHour < 13 Then
                    dtSym = dtHour
                Else
                    dtSym = dtHour - 12

                End If
                DTString = dtSym & ":" & Format(dtMinute, "00") & ":" & Format(dtSecond, "00")
                If dtHour < 12 Then
                    DTString = DTString & "am"
                Else
                    DTString = DTString & "pm"
                End If
            End If
            DataGridView1.Rows(rowI).Cells(2).Value = DTString
        End If

        '[Parameter]
        Select Case dtParam
            Case 0
                dtSym = "pH"
            Case 1
                dtSym = "mV"
            Case 2
                dtSym = "Cond"
            Case 3
                dtSym = "TDS"
            Case 4
                dtSym = "Salt"
            Case 7
                If dtUnit1 = 2 Then
                    dtSym = "pH"
                Else
                    dtSym = "Cond"
                End If
        End Select
        DataGridView1.Rows(rowI).Cells(3).Value = dtSym

        '[MeasureValue]
        Select Case dtDot
            Case 0
                dtSym = dtValue
            Case 1
                dtSym = Format(dtValue / 10, "#0.0")
            Case 2
                dtSym = Format(dtValue / 100, "#0.00")
            Case 3
                dtSym = Format(dtValue / 1000, "#0.000")
        End Select
        DataGridView1.Rows(rowI).Cells(4).Value = dtSym

        '[Unit1]
        Select Case dtUnit1
            Case 2
                dtSym = "pH"
            Case 3
                dtSym = "mV"
            Case 4
                dtSym = "mS/cm"
            Case 5
                dtSym = "uS/cm"
            Case 6
                dtSym = "g/L"
            Case 7
                dtSym = "mg/L"
            Case 8
                dtSym = "ug/L"
            Case 9
                dtSym = "ppt"
            Case 10
                dtSym = "ppm"
            Case 11
                dtSym = "ppb"
            Case 12
                dtSym = "Ω·cm"
            Case 13
                dtSym = "KΩ·cm"
            Case 14
                dtSym = "MΩ·cm"
            Case 15
                dtSym = "%"
        End Select
        DataGridView1.Rows(rowI).Cells(5).Value = dtSym

        '[Temperature]
        If CF = 1 Then
            DataGridView1.Rows(rowI).Cells(6).Value = Format(dtTemp / 10, "#0.0")
            DataGridView1.Rows(rowI).Cells(7).Value = "℃"
        Else
            ' dtTemp is in tenths of ℃ and 320 is 32 °F in tenths, so dtTemp 250 gives
            ' (450 + 320) / 10 = 77.0℉.
            DataGridView1.Rows(rowI).Cells(6).Value = Format((1.8 * dtTemp + 320) / 10, "#0.0")
            DataGridView1.Rows(rowI).Cells(7).Value = "℉"
        End If

        '[MTC/ATC]
        If dtMTC = 1 Then  '手动
            If Language = 0 Then
                DataGridView1.Rows(rowI).Cells(8).Value = "MTC"
            Else
                DataGridView1.Rows(rowI).Cells(8).Value = "Manual"
            End If
        Else
            If Language = 0 Then
                DataGridView1.Rows(rowI).Cells(8).Value = "ATC"
            Else
                DataGridView1.Rows(rowI).Cells(8).Value = "Auto"
            End If
        End If
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Dim coms() As String = IO.Ports.SerialPort.GetPortNames()
        Dim s As String
        ComboBox1.Items.Clear()
        ToolStripStatusLabel1.Text = "Searching for the meter,please wait..."
        For Each s In coms
            ComboBox1.Items.Add(s)
        Next

        If ComboBox1.Items.Count > 0 Then
            ComX = 0
            ComboBox1.Text = CStr(ComboBox1.Items(ComX))
            SerialPort1.Close()    ' a search may still hold a port open
            SerialPort1.PortName = ComboBox1.Text
            Timer1.Enabled = True
            Timer2.Enabled = True

            strTxd = "&CY#"
            Try
                SerialPort1.Open()
            Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IO.IOException
                Timer2.Enabled = False    ' Timer1 still moves on to the next port after 3 s
            End Try
            If SerialPort1.IsOpen = True Then
                SerialPort1.Write(strTxd)
            End If

            ' Stage 1 lets Timer1 count unanswered handshakes; only an SN reply moves it to 2.
            ComStage = 1
            ComCT = 0
        End If
    End Sub

    Private Sub btnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim coms() As String = IO.Ports.SerialPort.GetPortNames()
        Dim s As String


        Language = 0
        date_format = 0
        time_format = 0
        ' CF 1 (℃) and format 0 stand until a "PA" reply overwrites them.
        CF = 1
        SN = 1

        ComboBox1.Items.Clear()
        ToolStripStatusLabel1.Text = "Searching for the meter,please wait..."
        For Each s In coms
            ComboBox1.Items.Add(s)
        Next

        If ComboBox1.Items.Count > 0 Then
            ComX = 0
            ComboBox1.Text = CStr(ComboBox1.Items(ComX))
            SerialPort1.PortName = ComboBox1.Text
            Timer1.Enabled = True
            Timer2.Enabled = True

            strTxd = "&CY#"
            Try
                SerialPort1.Open()
            Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IO.IOException
                Timer2.Enabled = False    ' Timer1 still moves on to the next port after 3 s
            End Try
            If SerialPort1.IsOpen = True Then
                SerialPort1.Write(strTxd)
            End If

            ComStage = 1
            ComCT = 0
        End If
    End Sub
End Class
