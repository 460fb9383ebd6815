''' <summary>
''' Drives two serial ports from one form: each port can be opened, written to and echoed into its
''' own text box, and port 1 also runs timed collection runs. Timer1 refreshes both port lists, then
''' dispatches on GM. A GM of 0 decodes live ':7881' frames that the port 1 receive handler buffers
''' in NowStrData, while 4 to 7 are runs started by the F4-F7 buttons. A run sends the ID frame from
''' SetID, counts ticks up to the TextBox1 limit and parses the replies left in txtDataReceived into
''' RCData; it then either requests another window through NexF4_1 or merges the rows into RCData2,
''' saves them as tab-separated text and returns GM to 0. Receive handlers run off the UI thread,
''' reach controls only through BeginInvoke, and share NowStrData under NowStrLock.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Set by the F2 buttons just before their write. The next DataReceived on either port decodes
    ''' its chunk with ConvertStr, adds CRLF and clears the flag, so only that one chunk is decoded.
    ''' </summary>
    Dim B_F As Boolean = False
    ''' <summary>
    ''' Timer ticks counted in the current collection window; F4-F7 close the window once it exceeds
    ''' TextBox1 times 60.
    ''' </summary>
    Dim f4Time As UInt64
    ''' <summary>
    ''' Counting is on only between a request write and the close of its window, so f4Time stands
    ''' still while a closed window is parsed.
    ''' </summary>
    Dim f4Time_F As Boolean = False
    ''' <summary>
    ''' Report text of the running collection: the header written when a run starts, then the merged
    ''' rows and the raw text, saved at the end of the run. ButtonF3_1 declares a local of the same
    ''' name, so it leaves this one alone.
    ''' </summary>
    Dim OutText As String = ""
    ''' <summary>
    ''' Parsed frames of every window of one run, one row per ':7881' match. Columns 0-2 hold
    ''' period, old number and new number, then the mode's measurement columns follow, and a failed
    ''' parse fills its row with 65535. F0 reuses the rows from row 0 on every tick.
    ''' </summary>
    Dim RCData(6000, 10) As Integer
    ''' <summary>
    ''' Merged output rows built from RCData at the end of a run, one per distinct old number, from
    ''' row 0 up to lastRow2.
    ''' </summary>
    Dim RCData2(3000, 10) As Integer
    ''' <summary>
    ''' Rows in use in RCData: reset to 0 when a run starts and on every F0 tick, but kept across
    ''' the windows of one run.
    ''' </summary>
    Dim RCCount As Integer
    ''' <summary>
    ''' Timer1 mode: 4 to 7 select the handler of the running collection, and any other value
    ''' selects the live decoder F0. The port 1 receive handler buffers into NowStrData only while
    ''' it is 0.
    ''' </summary>
    Dim GM As Integer = 0
    ''' <summary>
    ''' Old and new number of the last parsed frame of a window; a run ends only when old equals new
    ''' - 1.
    ''' </summary>
    Dim Nold As Integer
    Dim Nnew As Integer
    ''' <summary>
    ''' Raw receive text of every window in the run, appended at each window close and written after
    ''' the merged rows.
    ''' </summary>
    Dim OutText_D As String = ""
    ''' <summary>
    ''' Reference values for the first output row: column i4 of RCData2 is compared with ST(i4 - 3),
    ''' filled in Form1_Load.
    ''' </summary>
    Dim ST(10) As Integer
    ''' <summary>
    ''' Appended by SerialPort1_DataReceived on its worker thread and trimmed by F0 on the UI
    ''' thread, each change made under NowStrLock.
    ''' </summary>
    Dim NowStrData As String = "" '定期読込用受信バッファー
    Dim NowStrLock As New Object
    ''' <summary>
    ''' Request frame built by SetID and kept so that NexF4_1 can resend the same request for each
    ''' window of a run.
    ''' </summary>
    Dim ID As String
    ''' <summary>
    ''' Rebuilds lstCOMPorts only when the system port names differ in count or in order from the
    ''' listed items. On ticks with no change the user's selection is left alone, while a rebuild
    ''' selects the first port.
    ''' </summary>
    Private Sub UpdateCOMPortList()
        Dim I As Integer = 0
        Dim bNewListRequired As Boolean = False

        ' Check if Port Count has Changed
        If lstCOMPorts.Items.Count = IO.Ports.SerialPort.GetPortNames.Length Then
            For Each PortName In IO.Ports.SerialPort.GetPortNames()
                If lstCOMPorts.Items(I).Equals(PortName) = False Then
                    bNewListRequired = True
                End If
                I += 1
            Next
        Else
            bNewListRequired = True
        End If
        If bNewListRequired = True Then
            lstCOMPorts.Items.Clear()
            For Each PortName In IO.Ports.SerialPort.GetPortNames
                lstCOMPorts.Items.Add(PortName)
            Next
            ' Pick a COM Port to Default
            If lstCOMPorts.Items.Count > 0 Then lstCOMPorts.SelectedIndex = 0
        End If

    End Sub
    ''' <summary>
    ''' Same as UpdateCOMPortList, for lstCOMPorts2.
    ''' </summary>
    Private Sub UpdateCOMPortList2()
        Dim I As Integer = 0
        Dim bNewListRequired As Boolean = False

        ' Check if Port Count has Changed
        If lstCOMPorts2.Items.Count = IO.Ports.SerialPort.GetPortNames.Length Then
            For Each PortName In IO.Ports.SerialPort.GetPortNames()
                If lstCOMPorts2.Items(I).Equals(PortName) = False Then
                    bNewListRequired = True
                End If
                I += 1
            Next
        Else
            bNewListRequired = True
        End If
        If bNewListRequired = True Then
            lstCOMPorts2.Items.Clear()
            For Each PortName In IO.Ports.SerialPort.GetPortNames
                lstCOMPorts2.Items.Add(PortName)
            Next
            ' Pick a COM Port to Default
            If lstCOMPorts2.Items.Count > 0 Then lstCOMPorts2.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' The lists are refreshed on every tick, runs included, before one step of the mode in GM.
    ''' Window lengths are therefore measured in Timer1 intervals.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        UpdateCOMPortList()
        UpdateCOMPortList2()
        Select Case GM
            Case 4
                Call F4()
            Case 5
                Call F5()
            Case 6
                Call F6()
            Case 7
                Call F7()
            Case Else
                Call F0()
        End Select

    End Sub

    ''' <summary>
    ''' With no port listed SelectedIndex is -1 and Items throws. That and a failed Open both land
    ''' in the Catch, where btnClose_Click restores the button states.
    ''' </summary>
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Try
            ' Assign user selected COM port to serial port object.
            SerialPort1.PortName = lstCOMPorts.Items(lstCOMPorts.SelectedIndex).ToString
            SerialPort1.Open()
            ' Controls are switched only after Open has succeeded.
            btnConnect.Enabled = False
            lstCOMPorts.Enabled = False
            btnClose.Enabled = True
            txtDataReceived.Clear()
            txtDataReceived.AppendText("Connected." & vbCrLf)
        Catch ex As Exception
            btnClose_Click(Me, e)
        End Try
    End Sub
    ''' <summary>
    ''' Same as btnConnect_Click, for SerialPort2 and its controls.
    ''' </summary>
    Private Sub btnConnect2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect2.Click
        Try
            ' Assign user selected COM port to serial port object.
            SerialPort2.PortName = lstCOMPorts2.Items(lstCOMPorts2.SelectedIndex).ToString
            SerialPort2.Open()
            btnConnect2.Enabled = False
            lstCOMPorts2.Enabled = False
            btnClose2.Enabled = True
            txtDataReceived2.Clear()
            txtDataReceived2.AppendText("Connected." & vbCrLf)
        Catch ex As Exception
            btnClose2_Click(Me, e)
        End Try

    End Sub
    ''' <summary>
    ''' Button states are reset first, so the form is usable again even when the port calls below
    ''' throw.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        btnClose.Enabled = False
        btnConnect.Enabled = True
        lstCOMPorts.Enabled = True
        Try
            ' Discarding on a port that is not open throws; the empty Catch swallows it, which
            ' also skips Close for such a port.
            SerialPort1.DiscardInBuffer()
            SerialPort1.DiscardOutBuffer()
            SerialPort1.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Port 2 counterpart of btnClose_Click.
    ''' </summary>
    Private Sub btnClose2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose2.Click
        btnClose2.Enabled = False
        btnConnect2.Enabled = True
        lstCOMPorts2.Enabled = True
        Try
            SerialPort2.DiscardInBuffer()
            SerialPort2.DiscardOutBuffer()
            SerialPort2.Close()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Runs on a SerialPort worker thread. Each chunk is echoed through SetText, and when GM is 0
    ''' it is also appended to NowStrData, where F0 can join a frame split across several chunks.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        Dim InData As String
        Dim text2 As String
        Try
            ' Read Existing Buffer.
            InData = SerialPort1.ReadExisting()
            If B_F = True Then
                text2 = ConvertStr(InData)
                SetText(text2 & vbCrLf)
                B_F = False
            Else
                ' Display data to user.
                SetText(InData)
                If GM = 0 Then
                    SyncLock NowStrLock
                        NowStrData = NowStrData + InData
                    End SyncLock
                End If
            End If
        Catch ex As Exception
            ' btnClose_Click touches controls, so from this thread it is queued onto the UI thread
            ' instead of being called.
            Me.BeginInvoke(New EventHandler(AddressOf btnClose_Click), Me, e)
        End Try
    End Sub

    ''' <summary>
    ''' Port 2 echoes the chunk, or decodes it after an F2 request; its data never feeds NowStrData
    ''' or the collection runs.
    ''' </summary>
    Private Sub SerialPort2_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort2.DataReceived
        Dim InData As String
        Dim text2 As String
        Try

            InData = SerialPort2.ReadExisting()
            If B_F = True Then
                text2 = ConvertStr(InData)
                SetText2(text2 & vbCrLf)
                B_F = False
            Else
                SetText2(InData)
            End If
        Catch ex As Exception
            Me.BeginInvoke(New EventHandler(AddressOf btnClose2_Click), Me, e)
        End Try
    End Sub

    Public Delegate Sub SetTextCallback(ByVal [text] As String)
    ''' <summary>
    ''' Appends to txtDataReceived from any thread. Off the UI thread it queues itself through
    ''' BeginInvoke, so the append happens later on the UI thread.
    ''' </summary>
    Private Sub SetText(ByVal text As String)
        If Me.txtDataReceived.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetText)
            ' BeginInvoke does not wait for the UI thread, so a Close there never waits on this
            ' thread.
            Me.BeginInvoke(d, New Object() {text})
        Else
            Me.txtDataReceived.AppendText(text)
        End If
    End Sub
    ''' <summary>
    ''' SetText for txtDataReceived2.
    ''' </summary>
    Private Sub SetText2(ByVal text As String)
        If Me.txtDataReceived2.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetText2)
            Me.BeginInvoke(d, New Object() {text})
        Else
            Me.txtDataReceived2.AppendText(text)
        End If
    End Sub
    
    ''' <summary>
    ''' Sends the text as typed, with no line ending; a write failure closes port 1 through
    ''' btnClose_Click.
    ''' </summary>
    Private Sub btnSendData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendData.Click
        Try
            SerialPort1.Write(txtData.Text)
        Catch ex As Exception

            btnClose_Click(Me, e)
        End Try
    End Sub

    ''' <summary>
    ''' Port 2 version of btnSendData_Click.
    ''' </summary>
    Private Sub btnSendData2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendData2.Click
        Try
            SerialPort2.Write(txtData2.Text)
        Catch ex As Exception

            btnClose2_Click(Me, e)
        End Try
    End Sub

    ''' <summary>
    ''' As btnSendData_Click, with CRLF appended.
    ''' </summary>
    Private Sub btnSendData_CL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendData_CL.Click
        Try
            SerialPort1.Write(txtData.Text & vbCrLf)

        Catch ex As Exception

            btnClose_Click(Me, e)
        End Try
    End Sub

    ''' <summary>
    ''' Port 2 version of btnSendData_CL_Click.
    ''' </summary>
    Private Sub btnSendData_CL2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendData_CL2.Click
        Try
            SerialPort2.Write(txtData2.Text & vbCrLf)

        Catch ex As Exception

            btnClose2_Click(Me, e)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a fixed frame to port 1; ButtonF1_2 sends the same frame to port 2.
    ''' </summary>
    Private Sub ButtonF1_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonF1_1.Click
        Try
            SerialPort1.Write(":7880010001FFFFFFFFFFFFFFFF0E" & vbCrLf) '全灯
        Catch ex As Exception
            btnClose_Click(Me, e)
        End Try
    End Sub
    Private Sub ButtonF1_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonF1_2.Click
        Try
            SerialPort2.Write(":7880010001FFFFFFFFFFFFFFFF0E" & vbCrLf) '全灯
        Catch ex As Exception
            btnClose2_Click(Me, e)
        End Try
    End Sub


    ''' <summary>
    ''' Sends txtData as the hex text of its code page 932 bytes, each byte appended as Hex of its
    ''' value. For example "A" is byte &amp;H41 and goes out as the two characters "41".
    ''' </summary>
    Private Sub ButtonF2_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonF2_1.Click
        Dim InByte() As Byte
        Dim k As Integer
        InByte = System.Text.Encoding.GetEncoding(932).GetBytes(txtData.Text)
        Dim K_Cd As String = ""
        For k = 0 To InByte.Length - 1
            K_Cd = K_Cd & Hex(InByte(k))
        Next
        ' The flag is set before the write, because the reply may arrive as soon as the write is
        ' done.
        B_F = True
        Try
            SerialPort1.Write(K_Cd)
        Catch ex As Exception
            ' Nothing was sent, so no reply is to be decoded.
            B_F = False
            btnClose_Click(Me, e)
        End Try

    End Sub
    ''' <summary>
    ''' Port 2 version of ButtonF2_1_Click.
    ''' </summary>
    Private Sub ButtonF2_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonF2_2.Click
        Dim InByte() As Byte
        Dim k As Integer
        InByte = System.Text.Encoding.GetEncoding(932).GetBytes(txtData2.Text)
        Dim K_Cd As String = ""
        For k = 0 To InByte.Length - 1
            K_Cd = K_Cd & Hex(InByte(k))
        Next
        B_F = True
        Try
            SerialPort2.Write(K_Cd)
        Catch ex As Exception
            B_F = False
            btnClose2_Click(Me, e)
        End Try

    End Sub
    ''' <summary>
    ''' Two hex digits make one byte. A Shift_JIS lead byte (above 127, but not A1 to DF, the
    ''' half-width katakana) is read with the next byte as one four-digit double-byte code, and k
    ''' moves two further so those digits are consumed.
    ''' </summary>
    Public Function ConvertStr(ByVal InText As String) As String
        Dim Str As String = ""
        Dim k As Object
        ' Adding 2 to k in the body, on top of Step 2, moves four digits past a double-byte code.
        For k = 1 To Len(InText) Step 2
            Dim cd As Object
            ' Val with the &H prefix reads the pair as hex; for "41" cd is 65 and Chr gives "A".
            cd = Val("&H" & Mid(InText, k, 2))
            If cd > 127 And (cd < &HA1 Or cd > &HDF) Then
                cd = Val("&H" & Mid(InText, k, 4))
                k = k + 2
            End If
            Str = Str & Chr(cd)
        Next
        Return Str
    End Function

    ''' <summary>
    ''' Frames txtData as ':' + 7880 01 + text + checksum + CRLF, echoes it and writes it to port 1.
    ''' txtData is read as hex byte pairs.
    ''' </summary>
    Private Sub ButtonF3_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonF3_1.Click
        Dim i As Object
        Dim LBCC, LBCC0, LBCC1 As Byte
        Dim OutText As String
        OutText = "7880" & "01" & txtData.Text
        Dim LBCC8 As UInt16 = 0
        ' With txtData "00" the bytes 78 80 01 00 sum to 249.
        For i = 0 To OutText.Length / 2 - 1 Step 1
            LBCC8 = LBCC8 + CInt("&H" & Mid(OutText, 2 * i + 1, 2))
        Next
        ' The 249 of that example gives 256 - 249 = 7, the value that brings the total to 0 mod
        ' 256.
        LBCC = (256 - (LBCC8 And &HFF)) And &HFF
        ' Hex of each nibble keeps the leading zero, so 7 goes out as "07", where Hex(7) would
        ' give "7".
        LBCC0 = LBCC >> 4
        LBCC1 = LBCC And &HF
        OutText = ":" & OutText & Hex(LBCC0) & Hex(LBCC1) & vbCrLf
        ' On the UI thread SetText appends at once, so the echo comes before any reply.
        Call SetText(vbCrLf & "送信" & OutText)
        Try
            SerialPort1.Write(OutText)
        Catch ex As Exception
            btnClose_Click(Me, e)
        End Try
    End Sub

    ''' <summary>
    ''' Starts an F4 run: it sends the request, arms the window counter, writes the report header,
    ''' zeroes RCCount and sets GM to 4 so that Timer1 calls F4.
    ''' </summary>
    Private Sub ButtonF4_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonF4_1.Click
        ' SetID fills ID with the TextBox2 code, for this request and the retries in NexF4_1.
        Call SetID()
        Try
            SerialPort1.Write(ID)
        Catch ex As Exception
            ' No request went out, so no collection starts.
            btnClose_Click(Me, e)
            Exit Sub
        End Try
        f4Time = 0
        f4Time_F = True
        OutText = ""
        ' The reply is appended through BeginInvoke, which runs after this handler returns, so
        ' clearing after the write keeps it.
        txtDataReceived.Text = ""
        OutText = OutText & "周期(16進)" & vbTab & "NoOld(16進)" & vbTab & "NoNew(16進)" & vbTab & "湿度(x0.1%)" & vbTab & "温度(0.1℃)" & vbCrLf
        OutText_D = ""
        ' Rows from earlier runs stay in RCData but are overwritten from row 0.
        RCCount = 0
        GM = 4
    End Sub

    ''' <summary>
    ''' Stamps TextBox_T1 with the time of the last change, which includes clears and F0's appends,
    ''' not only received data.
    ''' </summary>
    Private Sub txtDataReceived_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDataReceived.TextChanged
        TextBox_T1.Text = Date.Now
    End Sub
    ''' <summary>
    ''' Same stamp for port 2's text box.
    ''' </summary>
    Private Sub txtDataReceived2_TextChanged(ByVal sender As System.Object, _
                    ByVal e As System.EventArgs) Handles txtDataReceived2.TextChanged
        TextBox_T2.Text = Date.Now
    End Sub
    ''' <summary>
    ''' Called on each tick while GM is 4. Once the window closes it parses every ':7881' frame,
    ''' then either restarts the window through NexF4_1 or merges the run's rows, asks for a file
    ''' and ends the run.
    ''' </summary>
    Public Sub F4()
        If f4Time_F = True Then
            f4Time = f4Time + 1
        End If
        ' With TextBox1 at "2" the limit is 120, so the window closes on the tick where f4Time
        ' becomes 121.
        If f4Time > (Long.Parse(TextBox1.Text) * 60) Then
            Dim k As Long
            ' OutText_D takes the raw window text before END!! is appended.
            OutText_D = OutText_D + txtDataReceived.Text
            f4Time = 0
            Dim InText As String
            ' The window parses the text box itself, so replies must stay in it. The text is read
            ' before END!! is appended, so that text is never parsed.
            InText = txtDataReceived.Text
            txtDataReceived.AppendText("END!!" & vbCrLf)
            f4Time_F = False
            ' Every position is tested, so a frame need not start a line. Field offsets count from
            ' the ':' of ':7881': for a frame at k = 1 the period is characters 48 to 51.
            For k = 1 To InText.Length - 5
                If Mid(InText, CInt(k), 5) = ":7881" Then
                    Try
                        RCData(RCCount, 0) = CInt("&H" & Mid(InText, CInt(k + 47), 4)) '周期(16進)
                        RCData(RCCount, 1) = CInt("&H" & Mid(InText, CInt(k + 51), 4)) 'No_old(16進)
                        RCData(RCCount, 2) = CInt("&H" & Mid(InText, CInt(k + 55), 4)) 'No(16進)
                        RCData(RCCount, 3) = CInt("&H" & Mid(InText, CInt(k + 59), 4)) '湿度(x0.1%)
                        RCData(RCCount, 4) = CInt("&H" & Mid(InText, CInt(k + 63), 4)) '温度(0.1℃)
                        RCCount = RCCount + 1
                    Catch ex As Exception
                        RCData(RCCount, 0) = 65535 '周期(16進)
                        RCData(RCCount, 1) = 65535 'No_old(16進)
                        RCData(RCCount, 2) = 65535 'No(16進)
                        RCData(RCCount, 3) = 65535 '湿度(x0.1%)
                        RCData(RCCount, 4) = 65535 '温度(0.1℃)
                        RCCount = RCCount + 1
                    End Try
                End If
            Next
            ' Until a window of the run has yielded a frame, the request is sent again. RCData has
            ' 6001 rows for all windows of one run.
            If RCCount = 0 Then
                Call NexF4_1()
                Exit Sub
            End If
            ' If the last row failed, both numbers are 65535, so old is not new - 1 and another
            ' window is requested.
            Nold = RCData(RCCount - 1, 1) 'No range=0~65536 /Int16
            Nnew = RCData(RCCount - 1, 2)
            Dim i4 As Integer
            Dim lastRow2 As Integer = 0
            Dim firstRow As Integer = 1
            ' Example: a last row with old 1F and new 20 ends the run, while old 1F with new 1F
            ' starts another window and keeps all rows.
            If Nold = Nnew - 1 Then
                ' The first parsed row becomes output row 0 only when both of its numbers are
                ' below 4095. Otherwise row 1 is used and the scan starts at row 2.
                If RCData(0, 1) < 4095 And RCData(0, 2) < 4095 Then '0から407C 4096=1024x4
                    For i4 = 0 To 4
                        RCData2(0, i4) = RCData(0, i4)
                    Next
                Else
                    For i4 = 0 To 4
                        RCData2(0, i4) = RCData(1, i4)
                    Next
                    firstRow = 2
                End If
                ' Rows whose old number equals the current output row are duplicates, and per
                ' measurement column the closer value is kept. A higher old number, or any after a
                ' failed row, opens a new row. A lower one is dropped.
                For k = firstRow To RCCount - 1
                    If RCData(k, 1) = RCData2(lastRow2, 1) Then
                        '***********************************************
                        If lastRow2 = 0 Then '最初は校正値とサンプルに一番近い（差が少ない）データを採用
                            For i4 = 3 To 4
                                ' Example with ST(0) = 500: output humidity 520 and duplicate 490
                                ' give 10 < 20, so 490 is kept. Ties keep the current value.
                                If (Math.Abs(RCData(k, i4) - ST(i4 - 3))) < Math.Abs(RCData2(lastRow2, i4) - ST(i4 - 3)) Then
                                    RCData2(lastRow2, i4) = RCData(k, i4)
                                End If
                            Next
                        Else '2度目からは一つ前と今回の平均に一番近い（差が少ない）データを採用
                            For i4 = 3 To 4
                                ' Example: previous row 600, current 640, duplicate 590 give 10 <
                                ' 40, so 590 replaces 640.
                                If Math.Abs(RCData(k, i4) - RCData2(lastRow2 - 1, i4)) < Math.Abs(RCData2(lastRow2, i4) - RCData2(lastRow2 - 1, i4)) Then
                                    RCData2(lastRow2, i4) = RCData(k, i4)
                                End If
                            Next
                        End If
                        '***********************************************

                    ElseIf RCData(k, 1) > RCData2(lastRow2, 1) Or RCData2(lastRow2, 1) = 65535 Then '16進表示でNoがインクリメント
                        lastRow2 = lastRow2 + 1
                        For i4 = 0 To 4
                            RCData2(lastRow2, i4) = RCData(k, i4)
                        Next
                    End If
                Next
                '  ---- 印字   ----------------------------------------------------
                For k = 0 To lastRow2
                    OutText = OutText _
                        & Hex(RCData2(k, 0)) & vbTab _
                        & Hex(RCData2(k, 1)) & vbTab _
                        & Hex(RCData2(k, 2)) & vbTab _
                        & RCData2(k, 3).ToString & vbTab _
                        & RCData2(k, 4).ToString & vbCrLf
                Next
                ' The raw text of all windows follows two tabs after the last merged row.
                OutText = OutText & vbTab & vbTab & OutText_D
                ' On cancel nothing is written and OutText is left as is. GM still returns to 0,
                ' and the next run start rewrites OutText from its header.
                If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                    My.Computer.FileSystem.WriteAllText(SaveFileDialog1.FileName, OutText, False)
                    OutText = ""
                End If
                ' With GM at 0, Timer1 runs F0 again and port 1 data feeds NowStrData.
                GM = 0
            Else
                Call NexF4_1()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Starts another window of the same run. RCCount, RCData and OutText_D are kept, so rows and
    ''' raw text accumulate. Clearing the box limits the next parse to new replies.
    ''' </summary>
    Public Sub NexF4_1()
        Try
            ' The ID built at the start of the run is resent, so TextBox2 edits made during a run
            ' have no effect until the next start.
            SerialPort1.Write(ID)
        Catch ex As Exception
            ' The port was closed during the run, so the run ends.
            btnClose_Click(Me, EventArgs.Empty)
            GM = 0
            Exit Sub
        End Try
        f4Time = 0
        f4Time_F = True
        txtDataReceived.Text = ""
    End Sub

    ''' <summary>
    ''' Same start as ButtonF4_1 with two more header columns; GM 5 makes Timer1 call F5.
    ''' </summary>
    Private Sub ButtonF5_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonF5_1.Click
        Call SetID()
        Try
            SerialPort1.Write(ID) '連続データ要求==>F4,F5,F6
        Catch ex As Exception
            btnClose_Click(Me, e)
            Exit Sub
        End Try
        f4Time = 0
        f4Time_F = True
        OutText = ""
        txtDataReceived.Text = ""
        OutText = OutText & "周期(16進)" & vbTab & "NoOld(16進)" & vbTab & "NoNew(16進)" & vbTab & "湿度(x0.1%)" _
        & vbTab & "温度(0.1℃)" & vbTab & "DI1-Count" & vbTab & "DI2-Count" & vbCrLf
        OutText_D = ""
        RCCount = 0
        GM = 5
    End Sub
    ''' <summary>
    ''' Same as F4 with seven columns. Fields at k + 67 and k + 71 fill columns 5 and 6, and merging
    ''' and printing cover columns 0 to 6.
    ''' </summary>
    Public Sub F5()
        If f4Time_F = True Then
            f4Time = f4Time + 1
        End If
        If f4Time > (Long.Parse(TextBox1.Text) * 60) Then
            Dim k As Long
            OutText_D = OutText_D + txtDataReceived.Text
            f4Time = 0
            Dim InText As String
            InText = txtDataReceived.Text
            txtDataReceived.AppendText("END!!" & vbCrLf)
            f4Time_F = False
            For k = 1 To InText.Length - 5
                If Mid(InText, CInt(k), 5) = ":7881" Then
                    Try
                        RCData(RCCount, 0) = CInt("&H" & Mid(InText, CInt(k + 47), 4)) '周期(16進)
                        RCData(RCCount, 1) = CInt("&H" & Mid(InText, CInt(k + 51), 4)) 'No_old(16進)
                        RCData(RCCount, 2) = CInt("&H" & Mid(InText, CInt(k + 55), 4)) 'No(16進)
                        RCData(RCCount, 3) = CInt("&H" & Mid(InText, CInt(k + 59), 4)) '湿度(x0.1%)
                        RCData(RCCount, 4) = CInt("&H" & Mid(InText, CInt(k + 63), 4)) '温度(0.1℃)
                        RCData(RCCount, 5) = CInt("&H" & Mid(InText, CInt(k + 67), 4)) 'DI1-Count
                        RCData(RCCount, 6) = CInt("&H" & Mid(InText, CInt(k + 71), 4)) 'DI2-Count
                        RCCount = RCCount + 1
                    Catch ex As Exception
                        RCData(RCCount, 0) = 65535 '周期(16進)
                        RCData(RCCount, 1) = 65535 'No_old(16進)
                        RCData(RCCount, 2) = 65535 'No(16進)
                        RCData(RCCount, 3) = 65535 '湿度(x0.1%)
                        RCData(RCCount, 4) = 65535 '温度(0.1℃)
                        RCData(RCCount, 5) = 65535 'DI1-Count
                        RCData(RCCount, 6) = 65535 'DI2-Count
                        RCCount = RCCount + 1
                    End Try
                End If
            Next
            If RCCount = 0 Then
                Call NexF4_1()
                Exit Sub
            End If
            Nold = RCData(RCCount - 1, 1) 'No range=0~65536 /Int16
            Nnew = RCData(RCCount - 1, 2)
            Dim i4 As Integer
            Dim lastRow2 As Integer = 0
            Dim firstRow As Integer = 1
            If Nold = Nnew - 1 Then
                If RCData(0, 1) < 4095 And RCData(0, 2) < 4095 Then '0から407C 4096=1024x4
                    For i4 = 0 To 6
                        RCData2(0, i4) = RCData(0, i4)
                    Next
                Else
                    For i4 = 0 To 6
                        RCData2(0, i4) = RCData(1, i4)
                    Next
                    firstRow = 2
                End If
                For k = firstRow To RCCount - 1
                    If RCData(k, 1) = RCData2(lastRow2, 1) Then
                        '***********************************************
                        If lastRow2 = 0 Then '最初は校正値とサンプルに一番近い（差が少ない）データを採用
                            ' For the first output row, ST(0) to ST(3) are the references for
                            ' columns 3 to 6.
                            For i4 = 3 To 6
                                If (Math.Abs(RCData(k, i4) - ST(i4 - 3))) < Math.Abs(RCData2(lastRow2, i4) - ST(i4 - 3)) Then
                                    RCData2(lastRow2, i4) = RCData(k, i4)
                                End If
                            Next
                        Else '2度目からは一つ前と今回の平均に一番近い（差が少ない）データを採用
                            For i4 = 3 To 6
                                If Math.Abs(RCData(k, i4) - RCData2(lastRow2 - 1, i4)) < Math.Abs(RCData2(lastRow2, i4) - RCData2(lastRow2 - 1, i4)) Then
                                    RCData2(lastRow2, i4) = RCData(k, i4)
                                End If
                            Next
                        End If
                        '***********************************************

                    ElseIf RCData(k, 1) > RCData2(lastRow2, 1) Or RCData2(lastRow2, 1) = 65535 Then '16進表示でNoがインクリメント
                        lastRow2 = lastRow2 + 1
                        For i4 = 0 To 6
                            RCData2(lastRow2, i4) = RCData(k, i4)
                        Next
                    End If
                Next
                '  ---- 印字   ----------------------------------------------------
                For k = 0 To lastRow2
                    OutText = OutText _
                        & Hex(RCData2(k, 0)) & vbTab _
                        & Hex(RCData2(k, 1)) & vbTab _
                        & Hex(RCData2(k, 2)) & vbTab _
                        & RCData2(k, 3).ToString & vbTab _
                        & RCData2(k, 4).ToString & vbTab _
                        & RCData2(k, 5).ToString & vbTab _
                        & RCData2(k, 6).ToString & vbCrLf
                Next
                OutText = OutText & vbTab & vbTab & OutText_D
                If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                    My.Computer.FileSystem.WriteAllText(SaveFileDialog1.FileName, OutText, False)
                    OutText = ""
                End If
                GM = 0
            Else
                Call NexF4_1()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same start as ButtonF5_1 with an eighth header column; GM 6 selects F6.
    ''' </summary>
    Private Sub ButtonF6_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonF6_1.Click
        Call SetID()
        Try
            SerialPort1.Write(ID) '連続データ要求==>F4,F5,F6
        Catch ex As Exception
            btnClose_Click(Me, e)
            Exit Sub
        End Try
        f4Time = 0
        f4Time_F = True
        OutText = ""
        txtDataReceived.Text = ""
        OutText = OutText _
        & "周期(16進)" & vbTab _
        & "NoOld(16進)" & vbTab _
        & "NoNew(16進)" & vbTab _
        & "湿度(x0.1%)" & vbTab _
        & "温度(0.1℃)" & vbTab _
        & "DI1-Count" & vbTab _
        & "DI2-Count" & vbTab _
        & "AI1-Value" _
        & vbCrLf
        OutText_D = ""
        RCCount = 0
        GM = 6
    End Sub
    ''' <summary>
    ''' F5 extended by column 7 from k + 75; the first output row also compares that column with
    ''' ST(4).
    ''' </summary>
    Public Sub F6()
        If f4Time_F = True Then
            f4Time = f4Time + 1
        End If
        If f4Time > (Long.Parse(TextBox1.Text) * 60) Then
            Dim k As Long
            OutText_D = OutText_D + txtDataReceived.Text
            f4Time = 0
            Dim InText As String
            InText = txtDataReceived.Text
            txtDataReceived.AppendText("END!!" & vbCrLf)
            f4Time_F = False
            For k = 1 To InText.Length - 5
                If Mid(InText, CInt(k), 5) = ":7881" Then
                    Try
                        RCData(RCCount, 0) = CInt("&H" & Mid(InText, CInt(k + 47), 4)) '周期(16進)
                        RCData(RCCount, 1) = CInt("&H" & Mid(InText, CInt(k + 51), 4)) 'No_old(16進)
                        RCData(RCCount, 2) = CInt("&H" & Mid(InText, CInt(k + 55), 4)) 'No(16進)
                        RCData(RCCount, 3) = CInt("&H" & Mid(InText, CInt(k + 59), 4)) '湿度(x0.1%)
                        RCData(RCCount, 4) = CInt("&H" & Mid(InText, CInt(k + 63), 4)) '温度(0.1℃)
                        RCData(RCCount, 5) = CInt("&H" & Mid(InText, CInt(k + 67), 4)) 'DI1-Count
                        RCData(RCCount, 6) = CInt("&H" & Mid(InText, CInt(k + 71), 4)) 'DI2-Count
                        RCData(RCCount, 7) = CInt("&H" & Mid(InText, CInt(k + 75), 4)) 'AI1-Value
                        RCCount = RCCount + 1
                    Catch ex As Exception
                        RCData(RCCount, 0) = 65535 '周期(16進)
                        RCData(RCCount, 1) = 65535 'No_old(16進)
                        RCData(RCCount, 2) = 65535 'No(16進)
                        RCData(RCCount, 3) = 65535 '湿度(x0.1%)
                        RCData(RCCount, 4) = 65535 '温度(0.1℃)
                        RCData(RCCount, 5) = 65535 'DI1-Count
                        RCData(RCCount, 6) = 65535 'DI2-Count
                        RCData(RCCount, 7) = 65535 'AI1-Value
                        RCCount = RCCount + 1
                    End Try
                End If
            Next
            If RCCount = 0 Then
                Call NexF4_1()
                Exit Sub
            End If
            Nold = RCData(RCCount - 1, 1) 'No range=0~65536 /Int16
            Nnew = RCData(RCCount - 1, 2)
            Dim i4 As Integer
            Dim lastRow2 As Integer = 0
            Dim firstRow As Integer = 1
            If Nold = Nnew - 1 Then
                If RCData(0, 1) < 4095 And RCData(0, 2) < 4095 Then '0から407C 4096=1024x4
                    For i4 = 0 To 7
                        RCData2(0, i4) = RCData(0, i4)
                    Next
                Else
                    For i4 = 0 To 7
                        RCData2(0, i4) = RCData(1, i4)
                    Next
                    firstRow = 2
                End If
                For k = firstRow To RCCount - 1
                    If RCData(k, 1) = RCData2(lastRow2, 1) Then
                        '***********************************************
                        If lastRow2 = 0 Then '最初は校正値とサンプルに一番近い（差が少ない）データを採用
                            For i4 = 3 To 7
                                If (Math.Abs(RCData(k, i4) - ST(i4 - 3))) < Math.Abs(RCData2(lastRow2, i4) - ST(i4 - 3)) Then
                                    RCData2(lastRow2, i4) = RCData(k, i4)
                                End If
                            Next
                        Else '2度目からは一つ前と今回の平均に一番近い（差が少ない）データを採用
                            For i4 = 3 To 7
                                If Math.Abs(RCData(k, i4) - RCData2(lastRow2 - 1, i4)) < Math.Abs(RCData2(lastRow2, i4) - RCData2(lastRow2 - 1, i4)) Then
                                    RCData2(lastRow2, i4) = RCData(k, i4)
                                End If
                            Next
                        End If
                        '***********************************************

                    ElseIf RCData(k, 1) > RCData2(lastRow2, 1) Or RCData2(lastRow2, 1) = 65535 Then '16進表示でNoがインクリメント
                        lastRow2 = lastRow2 + 1
                        For i4 = 0 To 7
                            RCData2(lastRow2, i4) = RCData(k, i4)
                        Next
                    End If
                Next
                '  ---- 印字   ----------------------------------------------------
                For k = 0 To lastRow2
                    OutText = OutText _
                        & Hex(RCData2(k, 0)) & vbTab _
                        & Hex(RCData2(k, 1)) & vbTab _
                        & Hex(RCData2(k, 2)) & vbTab _
                        & RCData2(k, 3).ToString & vbTab _
                        & RCData2(k, 4).ToString & vbTab _
                        & RCData2(k, 5).ToString & vbTab _
                        & RCData2(k, 6).ToString & vbTab _
                        & RCData2(k, 7).ToString & vbCrLf
                Next
                OutText = OutText & vbTab & vbTab & OutText_D
                If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                    My.Computer.FileSystem.WriteAllText(SaveFileDialog1.FileName, OutText, False)
                    OutText = ""
                End If
                GM = 0
            Else
                Call NexF4_1()
            End If
        End If
    End Sub

    ''' <summary>
    ''' ST(n) is the reference for RCData2 column n + 3, so F4 reads ST(0-1), F5 ST(0-3), F6 ST(0-4)
    ''' and F7 ST(0-6).
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ST(0) = 500
        ST(1) = 200
        ST(2) = 0
        ST(3) = 0
        ST(4) = 500
        ST(5) = 10000
        ST(6) = 200
    End Sub

    ''' <summary>
    ''' Same start with the ten-column header; GM 7 selects F7, whose report prints converted
    ''' values.
    ''' </summary>
    Private Sub ButtonF7_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonF7_1.Click
        Call SetID()
        Try
            SerialPort1.Write(ID) '連続データ要求==>F4,F5,F6,F7
        Catch ex As Exception
            btnClose_Click(Me, e)
            Exit Sub
        End Try
        f4Time = 0
        f4Time_F = True
        OutText = ""
        txtDataReceived.Text = ""
        OutText = OutText _
        & "周期(16進)" & vbTab _
        & "NoOld(16進)" & vbTab _
        & "NoNew(16進)" & vbTab _
        & "湿度(%)" & vbTab _
        & "温度(℃)" & vbTab _
        & "風力" & vbTab _
        & "雨量" & vbTab _
        & "照度(Lux)" & vbTab _
        & "気圧(hPa)" & vbTab _
        & "温度(℃)" _
        & vbCrLf
        OutText_D = ""
        RCCount = 0
        GM = 7
    End Sub
    ''' <summary>
    ''' Parses the same frame layout as F0 across a run. Columns 3 to 7 are raw four-digit fields,
    ''' and columns 8 and 9 are computed from five single bytes. The report prints scaled values and
    ''' adds lines for missing old numbers.
    ''' </summary>
    Public Sub F7()
        Dim k As Long
        Dim sdbyte(5) As Byte
        If f4Time_F = True Then
            f4Time = f4Time + 1
        End If
        If f4Time > (Long.Parse(TextBox1.Text) * 60) Then
            OutText_D = OutText_D + txtDataReceived.Text
            f4Time = 0
            Dim InText As String
            InText = txtDataReceived.Text
            txtDataReceived.AppendText("END!!" & vbCrLf)
            f4Time_F = False
            For k = 1 To InText.Length - 5
                If Mid(InText, CInt(k), 5) = ":7881" Then
                    Try
                        RCData(RCCount, 0) = CInt("&H" & Mid(InText, CInt(k + 47), 4)) '周期(16進)
                        RCData(RCCount, 1) = CInt("&H" & Mid(InText, CInt(k + 51), 4)) 'No_old(16進)
                        RCData(RCCount, 2) = CInt("&H" & Mid(InText, CInt(k + 55), 4)) 'No(16進)
                        RCData(RCCount, 3) = CInt("&H" & Mid(InText, CInt(k + 59), 4)) '湿度1(x0.1%)
                        RCData(RCCount, 4) = CInt("&H" & Mid(InText, CInt(k + 63), 4)) '温度1(0.1℃)
                        RCData(RCCount, 5) = CInt("&H" & Mid(InText, CInt(k + 67), 4)) '風力
                        RCData(RCCount, 6) = CInt("&H" & Mid(InText, CInt(k + 71), 4)) '雨量
                        RCData(RCCount, 7) = CInt("&H" & Mid(InText, CInt(k + 75), 4)) '照度(V)

                        ' Pressure is three bytes, low byte first. Bytes 00 80 3E make 3E8000 =
                        ' 4096000, and times 10 over 4096 gives 10000, printed as 1000.0.
                        sdbyte(0) = CByte("&H" & Mid(InText, CInt(k + 79), 2)) '気圧(20bit)
                        sdbyte(1) = CByte("&H" & Mid(InText, CInt(k + 81), 2))
                        sdbyte(2) = CByte("&H" & Mid(InText, CInt(k + 83), 2))
                        sdbyte(3) = CByte("&H" & Mid(InText, CInt(k + 85), 2)) '温度2(16bit)
                        sdbyte(4) = CByte("&H" & Mid(InText, CInt(k + 87), 2))
                        RCData(RCCount, 8) = CInt((sdbyte(2) * 256 * 256 + sdbyte(1) * 256 + sdbyte(0)) * 10 / 4096) '気圧(hPa)
                        ' The second temperature is a signed 16-bit value with the high byte last.
                        ' Bytes D0 FF give FFD0, which is -48 after subtracting 65536, so column 9
                        ' holds 425 - 1 = 424, printed as 42.4.
                        Dim wT As Integer = sdbyte(4) * 256 + sdbyte(3)
                        If wT >= 32768 Then
                            RCData(RCCount, 9) = CInt(425 + (wT - 65536) / 48)
                        Else
                            RCData(RCCount, 9) = CInt(425 + wT / 48)
                        End If ' 温度2
                        RCCount = RCCount + 1
                    Catch ex As Exception
                        RCData(RCCount, 0) = 65535 '周期(16進)
                        RCData(RCCount, 1) = 65535 'No_old(16進)
                        RCData(RCCount, 2) = 65535 'No(16進)
                        RCData(RCCount, 3) = 65535 '湿度(x0.1%)
                        RCData(RCCount, 4) = 65535 '温度(0.1℃)
                        RCData(RCCount, 5) = 65535 'DI1-Count
                        RCData(RCCount, 6) = 65535 'DI2-Count
                        RCData(RCCount, 7) = 65535 'AI1-Value
                        RCCount = RCCount + 1
                    End Try
                End If
            Next
            If RCCount = 0 Then
                Call NexF4_1()
                Exit Sub
            End If
            Nold = RCData(RCCount - 1, 1) 'No range=0~65536 /Int16
            Nnew = RCData(RCCount - 1, 2)
            Dim i4 As Integer
            Dim lastRow2 As Integer = 0
            Dim firstRow As Integer = 1
            If Nold = Nnew - 1 Then
                If RCData(0, 1) < 4095 And RCData(0, 2) < 4095 Then '0から407C 4096=1024x4
                    For i4 = 0 To 9
                        RCData2(0, i4) = RCData(0, i4)
                    Next
                Else
                    For i4 = 0 To 9
                        RCData2(0, i4) = RCData(1, i4)
                    Next
                    firstRow = 2
                End If
                For k = firstRow To RCCount - 1
                    If RCData(k, 1) = RCData2(lastRow2, 1) Then
                        '***********************************************
                        If lastRow2 = 0 Then '最初は校正値とサンプルに一番近い（差が少ない）データを採用
                            For i4 = 3 To 9
                                If (Math.Abs(RCData(k, i4) - ST(i4 - 3))) < Math.Abs(RCData2(lastRow2, i4) - ST(i4 - 3)) Then
                                    RCData2(lastRow2, i4) = RCData(k, i4)
                                End If
                            Next
                        Else '2度目からは一つ前と今回の平均に一番近い（差が少ない）データを採用
                            For i4 = 3 To 9
                                If Math.Abs(RCData(k, i4) - RCData2(lastRow2 - 1, i4)) < Math.Abs(RCData2(lastRow2, i4) - RCData2(lastRow2 - 1, i4)) Then
                                    RCData2(lastRow2, i4) = RCData(k, i4)
                                End If
                            Next
                        End If
                        '***********************************************

                    ElseIf RCData(k, 1) > RCData2(lastRow2, 1) Or RCData(k, 1) = 0 Or RCData2(lastRow2, 1) = 65535 Then '16進表示でNoがインクリメント
                        lastRow2 = lastRow2 + 1
                        For i4 = 0 To 9
                            RCData2(lastRow2, i4) = RCData(k, i4)
                        Next
                    End If
                Next
                '  ---- 印字   ----------------------------------------------------
                Dim HUM As Double
                Dim TE As Double
                Dim PRE As Double
                Dim TE2 As Double
                Dim LIGHT As Double
                For k = 0 To lastRow2
                    ' Raw values are tenths, so 235 prints as 23.5; the ".0" format keeps one
                    ' decimal place.
                    HUM = RCData2(k, 3) / 10
                    TE = RCData2(k, 4) / 10
                    PRE = RCData2(k, 8) / 10
                    TE2 = RCData2(k, 9) / 10
                    ' A raw illuminance r becomes (3332 / r - 2) * 3300 and then lux through the
                    ' power law below; r = 1111 gives about 3297 before the power law.
                    LIGHT = (3332 / RCData2(k, 7) - 2) * 3300
                    Dim AI_V As Double = 4050818.0 * Math.Pow(LIGHT, -1.342773) '(Lux)

                    ' Missing old numbers get lines holding only the previous period and the
                    ' number. Previous 10 and current 13 add lines for 11 and 12. A failed row
                    ' (65535) gets none.
                    If k > 0 AndAlso RCData2(k, 1) > RCData2(k - 1, 1) + 1 And RCData2(k, 1) > 1 And RCData2(k, 1) < 65535 Then
                        For i4 = 1 To RCData2(k, 1) - RCData2(k - 1, 1) - 1
                            OutText = OutText _
                           & Hex(RCData2(k - 1, 0)) & vbTab _
                           & Hex(RCData2(k - 1, 1) + i4) & vbCrLf
                        Next
                    End If
                    OutText = OutText _
                        & Hex(RCData2(k, 0)) & vbTab _
                        & Hex(RCData2(k, 1)) & vbTab _
                        & Hex(RCData2(k, 2)) & vbTab _
                        & HUM.ToString(".0") & vbTab _
                        & TE.ToString(".0") & vbTab _
                        & RCData2(k, 5).ToString & vbTab _
                        & RCData2(k, 6).ToString & vbTab _
                        & AI_V.ToString(".0") & vbTab _
                        & PRE.ToString(".0") & vbTab _
                        & TE2.ToString(".0") & vbCrLf
                Next
                ' As in F4, the raw text of all windows follows the rows, and cancelling the
                ' dialog writes nothing.
                OutText = OutText & vbTab & vbTab & OutText_D
                If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                    My.Computer.FileSystem.WriteAllText(SaveFileDialog1.FileName, OutText, False)
                    OutText = ""
                End If
                GM = 0
            Else
                Call NexF4_1()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs on each tick outside a run. It scans NowStrData for complete ':7881' frames, decodes
    ''' them as F7 does, drops the consumed text from the buffer and appends a readable block per
    ''' frame to txtDataReceived.
    ''' </summary>
    Public Sub F0()
        Dim k As Long
        Dim sdbyte(5) As Byte
        Dim found As Integer = 0
        Dim HUM As Double
        Dim TE As Double
        Dim PRE As Double
        Dim TE2 As Double
        Dim LIGHT As Double
        Dim InText As String
        ' Chunks appended after this read stay at the end of the buffer, and the Remove below
        ' drops only the parsed prefix, so those chunks are kept for the next tick.
        InText = NowStrData
        ' Rows are rebuilt from 0 on each tick, so RCCount here counts only this tick's frames.
        RCCount = 0
        Dim parsedLength As Integer = 0
        ' Only a frame that reaches one past its last field is parsed, so a trailing partial
        ' frame waits for the next tick.
        For k = 1 To InText.Length - 89
            If Mid(InText, CInt(k), 5) = ":7881" Then
                Try
                    RCData(RCCount, 0) = CInt("&H" & Mid(InText, CInt(k + 47), 4)) '周期(16進)
                    RCData(RCCount, 1) = CInt("&H" & Mid(InText, CInt(k + 51), 4)) 'No_old(16進)
                    RCData(RCCount, 2) = CInt("&H" & Mid(InText, CInt(k + 55), 4)) 'No(16進)
                    RCData(RCCount, 3) = CInt("&H" & Mid(InText, CInt(k + 59), 4)) '湿度1(x0.1%)
                    RCData(RCCount, 4) = CInt("&H" & Mid(InText, CInt(k + 63), 4)) '温度1(0.1℃)
                    RCData(RCCount, 5) = CInt("&H" & Mid(InText, CInt(k + 67), 4)) '風力
                    RCData(RCCount, 6) = CInt("&H" & Mid(InText, CInt(k + 71), 4)) '雨量
                    RCData(RCCount, 7) = CInt("&H" & Mid(InText, CInt(k + 75), 4)) '照度(V)
                    sdbyte(0) = CByte("&H" & Mid(InText, CInt(k + 79), 2)) '気圧(20bit)
                    sdbyte(1) = CByte("&H" & Mid(InText, CInt(k + 81), 2))
                    sdbyte(2) = CByte("&H" & Mid(InText, CInt(k + 83), 2))
                    sdbyte(3) = CByte("&H" & Mid(InText, CInt(k + 85), 2)) '温度2(16bit)
                    sdbyte(4) = CByte("&H" & Mid(InText, CInt(k + 87), 2))
                    RCData(RCCount, 8) = CInt((sdbyte(2) * 256 * 256 + sdbyte(1) * 256 + sdbyte(0)) * 10 / 4096) '気圧(hPa)
                    Dim wT As Integer = sdbyte(4) * 256 + sdbyte(3)
                    If wT >= 32768 Then
                        RCData(RCCount, 9) = CInt(425 + (wT - 65536) / 48)
                    Else
                        RCData(RCCount, 9) = CInt(425 + wT / 48) '温度2
                    End If
                    RCCount = RCCount + 1
                    found = 1
                    ' Remove(0, parsedLength) below drops the first k + 89 characters, one past the
                    ' last field of the last good frame. With no good frame parsedLength stays 0 and
                    ' nothing is removed.
                    parsedLength = CInt(k + 89)
                Catch ex As Exception
                    ' A failed frame takes no row, so nothing stale is shown for it.
                End Try

            End If
        Next
        SyncLock NowStrLock
            NowStrData = NowStrData.Remove(0, parsedLength)
        End SyncLock
        '---
        If found = 1 Then
            For k = 0 To RCCount - 1
                HUM = RCData(k, 3) / 10
                TE = RCData(k, 4) / 10
                PRE = RCData(k, 8) / 10
                TE2 = RCData(k, 9) / 10
                ' Same scaling as F7's report; each frame gives eight lines, headed by its new
                ' number in hex.
                LIGHT = (3332 / RCData(k, 7) - 2) * 3300
                Dim AI_V As Double = 4050818.0 * Math.Pow(LIGHT, -1.342773) '(Lux)
                txtDataReceived.AppendText("測定No=" & Hex(RCData(k, 2)) & vbCrLf)
                txtDataReceived.AppendText("湿度(%)=" & HUM.ToString(".0") & vbCrLf)
                txtDataReceived.AppendText("温度1(℃)=" & TE.ToString(".0") & vbCrLf)
                txtDataReceived.AppendText("風力=" & RCData(k, 5).ToString & vbCrLf)
                txtDataReceived.AppendText("雨量=" & RCData(k, 6).ToString & vbCrLf)
                txtDataReceived.AppendText("照度(Lux)=" & AI_V.ToString(".0") & vbCrLf)
                txtDataReceived.AppendText("気圧(hPa)=" & PRE.ToString(".0") & vbCrLf)
                txtDataReceived.AppendText("温度2(℃)=" & TE2.ToString(".0") & vbCrLf)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Builds ID, the request frame sent by the F4-F7 buttons and by every retry in NexF4_1: ':',
    ''' header with the TextBox2 code, checksum, CRLF.
    ''' </summary>
    Public Sub SetID()
        Dim LBCC, LBCC0, LBCC1 As Byte
        Dim i As Object
        Dim IDText As String
        ' TextBox2 is inserted as typed; the sum below reads IDText two characters at a time as
        ' hex.
        IDText = "7880" & "01" & "0001" & "BB" & TextBox2.Text & "CCCCDDDDEEEE"
        Dim LBCC8 As UInt16 = 0
        For i = 0 To IDText.Length / 2 - 1 Step 1
            LBCC8 = LBCC8 + CInt("&H" & Mid(IDText, 2 * i + 1, 2))
        Next
        ' Two's-complement checksum: all bytes plus this one sum to 0 mod 256. With TextBox2 at
        ' "01" the bytes 78 80 01 00 01 BB 01 CC CC DD DD EE EE sum to 1764, which is E4 mod 256.
        ' So LBCC = 256 - 228 = 28 = 1C.
        LBCC = (256 - (LBCC8 And &HFF)) And &HFF
        ' The nibble split keeps a leading zero, so the checksum is always two hex digits.
        LBCC0 = LBCC >> 4
        LBCC1 = LBCC And &HF
        ' NexF4_1 resends this exact string, CRLF included, for every later window of the run.
        ID = ":" & IDText & Hex(LBCC0) & Hex(LBCC1) & vbCrLf
    End Sub
End Class
