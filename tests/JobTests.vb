' One test a job of ../shared/jobs.md, through Form1's own controls and handlers.
<Collection("Program")>
Public Class JobTests
    ''' <summary>
    ''' P is the single Rig that xUnit shares across the "Program" collection, so every test drives
    ''' the same running form and ports, and open ports or box text left by one test carry into the
    ''' next; this is why tests close or connect before acting.
    ''' </summary>
    Private ReadOnly P As Rig

    Public Sub New(ByVal rig As Rig)
        P = rig
    End Sub

    <Fact>
    Public Sub Start_OpensForm1ThroughMyApplication()
        Assert.IsType(Of Win_PingPong.Form1)(P.Form)
        ' Get reads the caption on the UI thread through BeginInvoke, and fails with a timeout
        ' rather than hanging if the form stops answering.
        Assert.Equal("Win-PingPong", P.Get(Function() P.Form.Text))
    End Sub

    <Fact>
    Public Sub PortLists_FilledAndRebuiltOnlyWhenNamesChange()
        Dim lists() As String = {"lstCOMPorts", "lstCOMPorts2"}
        For Each list As String In lists
            ' The program fills the lists on its own, so each list is polled until both
            ' pseudo-terminal names appear before the last item is selected.
            Rig.WaitFor(Function() P.Items(list).Contains(Rig.PortName(1)) AndAlso P.Items(list).Contains(Rig.PortName(2)))
            P.Run(Sub() CType(P.Ctl(list), ComboBox).SelectedIndex = CType(P.Ctl(list), ComboBox).Items.Count - 1)
        Next
        ' The pause gives the program time to look at the ports again; the selection still being
        ' on the last item shows that a pass with unchanged names leaves the list as it was.
        Threading.Thread.Sleep(200)
        For Each list As String In lists
            Assert.Equal(P.Items(list).Count - 1, P.Get(Function() CType(P.Ctl(list), ComboBox).SelectedIndex))
        Next
        ' A new link named like the program's ports changes the set of names, after which each
        ' list must be back at index 0; Finally removes it so later tests see only the two rig
        ' ports.
        Process.Start("ln", "-s /dev/null /dev/ttyUSBt0").WaitForExit()
        Try
            For Each list As String In lists
                Rig.WaitFor(Function() P.Items(list).Contains("/dev/ttyUSBt0"))
                Assert.Equal(0, P.Get(Function() CType(P.Ctl(list), ComboBox).SelectedIndex))
            Next
        Finally
            IO.File.Delete("/dev/ttyUSBt0")
        End Try
    End Sub

    <Theory, InlineData(1), InlineData(2)>
    Public Sub ConnectAndClose(ByVal port As Integer)
        ' Closing first makes the test hold whatever state an earlier test left the port in.
        If P.Enabled(Rig.Named("btnClose", port)) Then P.Click(Rig.Named("btnClose", port))
        P.Connect(port)
        ' Equal rather than EndsWith: after connecting, the box must hold this line and nothing
        ' else.
        Assert.Equal("Connected." & vbCrLf, P.Text(Rig.Named("txtDataReceived", port)))
        ' Or joins the two states, so the assertion fails if either the Connect button or the list
        ' is still enabled.
        Assert.False(P.Enabled(Rig.Named("btnConnect", port)) Or P.Enabled(Rig.Named("lstCOMPorts", port)))
        P.Click(Rig.Named("btnClose", port))
        Assert.False(P.Enabled(Rig.Named("btnClose", port)))
        Assert.True(P.Enabled(Rig.Named("btnConnect", port)) And P.Enabled(Rig.Named("lstCOMPorts", port)))
    End Sub

    <Fact>
    Public Sub Receive_AppendsToTheBoxAndStampsTheTime()
        For Each port As Integer In {1, 2}
            Dim box As String = Rig.Named("txtDataReceived", port)
            P.Connect(port)
            ' The time box is cleared first so the value parsed below can only come from this
            ' receive.
            P.SetText("TextBox_T" & port, "")
            P.Far(port).Write("ping" & port)
            Rig.WaitFor(Function() P.Text(box).EndsWith("ping" & port))
            Assert.InRange(CDate(P.Text("TextBox_T" & port)), Date.Now.AddSeconds(-5), Date.Now)
            ' While the UI thread is busy the port is still read, so a Close there, which on the .NET
            ' Framework waits for the receiver, cannot hang.
            Dim serial As IO.Ports.SerialPort = P.Form.GetType().GetProperty("SerialPort" & port, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(P.Form)
            ' The function blocks the UI thread for about 600 ms while two chunks arrive;
            ' BytesToRead being 0 at the end shows the bytes left the port without it, and the
            ' wait below shows they still reach the box in order.
            Assert.Equal(0, P.Get(Function()
                                      For Each chunk As String In {"x", "y"}
                                          P.Far(port).Write(chunk)
                                          Threading.Thread.Sleep(300)
                                      Next
                                      Return serial.BytesToRead
                                  End Function))
            Rig.WaitFor(Function() P.Text(box).EndsWith("ping" & port & "xy"))
        Next
    End Sub

    <Theory, InlineData("btnSendData", ""), InlineData("btnSendData_CL", vbCrLf)>
    Public Sub SendData_WithoutAndWithCrLf(ByVal button As String, ByVal ending As String)
        For Each port As Integer In {1, 2}
            P.Connect(port)
            P.SetText(Rig.Named("txtData", port), "abc" & port)
            P.Click(Rig.Named(button, port))
            ' Expect compares everything sent since Click cleared the buffers, so a missing or
            ' extra CRLF fails.
            P.Far(port).Expect("abc" & port & ending)
        Next
    End Sub

    <Fact>
    Public Sub F1_SendsTheAllLightsFrame()
        For Each port As Integer In {1, 2}
            ' With the port closed nothing is sent and the controls stay as after Close.
            If P.Enabled(Rig.Named("btnClose", port)) Then P.Click(Rig.Named("btnClose", port))
            P.Click(Rig.Named("ButtonF1", port))
            Assert.True(P.Enabled(Rig.Named("btnConnect", port)))
            P.Connect(port)
            P.Click(Rig.Named("ButtonF1", port))
            ' Bytes 78 80 01 00 01 and eight FF sum to 0xF2 mod 256, so the trailing 0E brings the
            ' total to 0.
            P.Far(port).Expect(":7880010001FFFFFFFFFFFFFFFF0E" & vbCrLf)
        Next
    End Sub

    <Fact>
    Public Sub F2_SendsShiftJisHexAndDecodesTheNextChunk()
        P.Connect(1)
        P.Connect(2)
        P.SetText("txtData", "A温度")
        P.Click("ButtonF2_1")
        ' The text goes out as two hex digits a Shift_JIS byte, with no CRLF; port 2 then receives
        ' the same digits and must show them decoded.
        P.Far(1).Expect("4189B79378")
        P.Far(2).Write("4189B79378")
        Rig.WaitFor(Function() P.Text("txtDataReceived2").EndsWith("A温度" & vbCrLf))
        P.SetText("txtData2", "テスト")
        P.Click("ButtonF2_2")
        P.Far(2).Expect("836583588367")
        P.Far(1).Write("836583588367")
        Rig.WaitFor(Function() P.Text("txtDataReceived").EndsWith("テスト" & vbCrLf))
    End Sub

    <Fact>
    Public Sub F3_FramesThePayloadWithAChecksumOfTwoDigits()
        P.Connect(1)
        P.SetText("txtData", "0001BB15CCCCDDDDEEEE")
        P.Click("ButtonF3_1")
        ' The thirteen bytes from 78 to EE sum to 0xF8 mod 256, hence the checksum 08; the box
        ' also logs the frame after 送信.
        P.Far(1).Expect(":7880010001BB15CCCCDDDDEEEE08" & vbCrLf)
        Assert.EndsWith(vbCrLf & "送信:7880010001BB15CCCCDDDDEEEE08" & vbCrLf, P.Text("txtDataReceived"))
    End Sub

    ''' <summary>
    ''' Rig.Collect for the code 14 in TextBox2, for collections of three rows.
    ''' </summary>
    Private Function Collect(ByVal button As String, ByVal frames As String) As String()
        ' Code 14 instead of 01 raises the data byte by 0x13, so the checksum falls from
        ' Rig.Request's 1C to 09.
        Dim lines() As String = P.Collect(button, frames, "14", ":7880010001BB14CCCCDDDDEEEE09" & vbCrLf)
        ' The raw text received follows the table after two tabs.
        Assert.StartsWith(vbTab & vbTab & ":7881", lines(4))
        Return lines
    End Function

    <Fact>
    Public Sub F4_CollectsHumidityAndTemperature()
        ' New number 10 appears as "A", since the numbers are shown in hex while humidity and
        ' temperature stay decimal and unscaled.
        Dim lines() As String = Collect("ButtonF4_1", Rig.Frame(0, 10, 500, 200) & Rig.Frame(1, 10, 510, 202) & Rig.Frame(9, 10, 520, 204))
        Assert.Equal("周期(16進)" & vbTab & "NoOld(16進)" & vbTab & "NoNew(16進)" & vbTab & "湿度(x0.1%)" & vbTab & "温度(0.1℃)", lines(0))
        Assert.Equal("3C" & vbTab & "0" & vbTab & "A" & vbTab & "500" & vbTab & "200", lines(1))
        Assert.Equal("3C" & vbTab & "1" & vbTab & "A" & vbTab & "510" & vbTab & "202", lines(2))
        Assert.Equal("3C" & vbTab & "9" & vbTab & "A" & vbTab & "520" & vbTab & "204", lines(3))
    End Sub

    <Fact>
    Public Sub F5_AddsTheDiCounts()
        ' The rest field starts 0003 0004 instead of the default 0001 0002, and those two values
        ' become the DI columns.
        Dim lines() As String = Collect("ButtonF5_1", Rig.Frame(0, 10, 500, 200, "00030004034100003FD0D5") & Rig.Frame(1, 10, 510, 202) & Rig.Frame(9, 10, 520, 204))
        Assert.Equal("3C" & vbTab & "0" & vbTab & "A" & vbTab & "500" & vbTab & "200" & vbTab & "3" & vbTab & "4", lines(1))
    End Sub

    <Fact>
    Public Sub F6_AddsAi1()
        Dim lines() As String = Collect("ButtonF6_1", Rig.Frame(0, 10, 500, 200) & Rig.Frame(1, 10, 510, 202) & Rig.Frame(9, 10, 520, 204))
        ' After the default 0001 and 0002 comes 0341, which is 833 in decimal.
        Assert.Equal("3C" & vbTab & "0" & vbTab & "A" & vbTab & "500" & vbTab & "200" & vbTab & "1" & vbTab & "2" & vbTab & "833", lines(1))
    End Sub

    <Fact>
    Public Sub F7_CollectsWeatherForTheCodeInTextBox2()
        ' Unlike F4, humidity 500 and temperature 200 appear scaled as 50.0 and 20.0.
        Dim lines() As String = Collect("ButtonF7_1", Rig.Frame(0, 3, 500, 200) & Rig.Frame(1, 3, 510, 202) & Rig.Frame(2, 3, 520, 204))
        ' Humidity, temperature, wind, rain, raw light 833 as lux, pressure 00 00 3F, temperature 2 D0 D5.
        Assert.Equal("3C" & vbTab & "0" & vbTab & "3" & vbTab & "50.0" & vbTab & "20.0" & vbTab & "1" & vbTab & "2" & vbTab & "30.1" & vbTab & "1008.0" & vbTab & "20.0", lines(1))
    End Sub

    <Fact>
    Public Sub F0_ShowsArrivingFramesDecoded()
        P.Connect(1)
        ' Number 2B arrives in hex, and humidity 612 must show as 61.2.
        P.Far(1).Write(Rig.Frame(&H2A, &H2B, 612, 235))
        Rig.WaitFor(Function() P.Text("txtDataReceived").Contains("測定No=2B"))
        ' Contains, not Equal, because text from earlier tests stays in the box.
        Assert.Contains("測定No=2B" & vbCrLf & "湿度(%)=61.2" & vbCrLf & "温度1(℃)=23.5" & vbCrLf & "風力=1" & vbCrLf & "雨量=2" & vbCrLf &
                        "照度(Lux)=30.1" & vbCrLf & "気圧(hPa)=1008.0" & vbCrLf & "温度2(℃)=20.0" & vbCrLf, P.Text("txtDataReceived"))
    End Sub
End Class
