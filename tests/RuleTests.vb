' The rules that the jobs rest on, where a fault would hide.
<Collection("Program")>
Public Class RuleTests
    Private ReadOnly P As Rig

    Public Sub New(ByVal rig As Rig)
        P = rig
    End Sub

    <Fact>
    Public Sub Connect_WithNoPortSelected_LeavesTheControlsAsAfterClose()
        For Each port As Integer In {1, 2}
            If P.Enabled(Rig.Named("btnClose", port)) Then P.Click(Rig.Named("btnClose", port))
            P.SetText(Rig.Named("txtDataReceived", port), "")
            ' The list and Close are set otherwise first, so that only the reset brings them back.
            P.Run(Sub()
                      CType(P.Ctl(Rig.Named("lstCOMPorts", port)), ComboBox).SelectedIndex = -1
                      P.Ctl(Rig.Named("lstCOMPorts", port)).Enabled = False
                      P.Ctl(Rig.Named("btnClose", port)).Enabled = True
                  End Sub)
            P.Click(Rig.Named("btnConnect", port))
            Assert.True(P.Enabled(Rig.Named("btnConnect", port)) And P.Enabled(Rig.Named("lstCOMPorts", port)))
            Assert.False(P.Enabled(Rig.Named("btnClose", port)))
            Assert.Equal("", P.Text(Rig.Named("txtDataReceived", port)))
        Next
    End Sub

    <Fact>
    Public Sub Collection_MergesRepeatedOldNumbersByTheReferenceValues()
        ' Repeats of the first row are judged against ST (500, 200), those of later rows against
        ' the row before; a lower old number is dropped.
        Dim lines() As String = P.Collect("ButtonF4_1", Rig.Frame(0, 9, 450, 260) & Rig.Frame(0, 9, 520, 150) & Rig.Frame(0, 9, 505, 240) &
                                          Rig.Frame(1, 9, 530, 210) & Rig.Frame(1, 9, 700, 300) & Rig.Frame(0, 9, 999, 999) & Rig.Frame(2, 3, 0, 0))
        Assert.Equal("3C" & vbTab & "0" & vbTab & "9" & vbTab & "505" & vbTab & "240", lines(1))
        Assert.Equal("3C" & vbTab & "1" & vbTab & "9" & vbTab & "530" & vbTab & "210", lines(2))
        Assert.Equal("3C" & vbTab & "2" & vbTab & "3" & vbTab & "0" & vbTab & "0", lines(3))
        Assert.StartsWith(vbTab & vbTab, lines(4))
    End Sub

    <Fact>
    Public Sub Collection_CutFrameTakesA65535Row_AndTheRunIsRequestedAgain()
        P.Connect(1)
        P.Click("ButtonF7_1")
        P.Far(1).Expect(Rig.Request)
        ' A window with no frame, then one with only a cut frame, whose row is skipped as the first.
        P.Far(1).Expect(Rig.Request)
        P.Far(1).Write(":78810000000000")
        P.Far(1).Expect(Rig.Request)
        ' The last frame is cut short, so its numbers are not consecutive.
        P.Far(1).Write(Rig.Frame(3, 9, 500, 200) & ":78810000000000")
        P.Far(1).Expect(Rig.Request)
        P.Far(1).Write(Rig.Frame(4, 5, 400, 180))
        Dim lines() As String = Split(P.Report(), vbCrLf)
        Assert.Equal("3C" & vbTab & "3" & vbTab & "9" & vbTab & "50.0" & vbTab & "20.0" & vbTab & "1" & vbTab & "2" & vbTab & "30.1" & vbTab & "1008.0" & vbTab & "20.0", lines(1))
        Assert.StartsWith("FFFF" & vbTab & "FFFF" & vbTab & "FFFF" & vbTab & "6553.5" & vbTab & "6553.5" & vbTab & "65535" & vbTab & "65535" & vbTab, lines(2))
        ' A row after the failed one is kept, with no lines for missing numbers.
        Assert.StartsWith("3C" & vbTab & "4" & vbTab & "5" & vbTab & "40.0", lines(3))
        Assert.StartsWith(vbTab & vbTab, lines(4))
    End Sub

    <Fact>
    Public Sub Collection_PortClosedDuringTheRun_EndsTheRun()
        P.Connect(1)
        P.Click("ButtonF5_1")
        P.Far(1).Expect(Rig.Request)
        P.Click("btnClose")
        ' The window ends and the request fails; the program goes on, back in F0.
        Rig.WaitFor(Function() P.Text("txtDataReceived").Contains("END!!"))
        P.Connect(1)
        P.Far(1).Write(Rig.Frame(&H4A, &H4B, 500, 200))
        Rig.WaitFor(Function() P.Text("txtDataReceived").Contains("測定No=4B"))
    End Sub

    <Fact>
    Public Sub F7_ConvertsAndAddsLinesForMissingNumbers()
        ' Raw light 416, pressure 00 50 3F, temperature 2 E0 01 (positive).
        Dim lines() As String = P.Collect("ButtonF7_1", Rig.Frame(0, 9, 500, 200) & Rig.Frame(1, 9, 510, 210, "0001000201A000503FE001") &
                                          Rig.Frame(4, 9, 520, 220) & Rig.Frame(5, 6, 0, 0))
        Assert.Equal("3C" & vbTab & "1" & vbTab & "9" & vbTab & "51.0" & vbTab & "21.0" & vbTab & "1" & vbTab & "2" & vbTab & "6.9" & vbTab & "1013.0" & vbTab & "43.5", lines(2))
        Assert.Equal("3C" & vbTab & "2", lines(3))
        Assert.Equal("3C" & vbTab & "3", lines(4))
        Assert.StartsWith("3C" & vbTab & "4" & vbTab & "9" & vbTab & "52.0", lines(5))
    End Sub

    <Fact>
    Public Sub F0_KeepsATrailingPartialFrameForTheNextTick()
        P.Connect(1)
        Dim second As String = Rig.Frame(&H3C, &H3D, 612, 202)
        ' Cut before the checksum, so the buffer ends at or within the last field.
        P.Far(1).Write(Rig.Frame(&H3A, &H3B, 587, 201) & second.Substring(0, 88))
        Rig.WaitFor(Function() P.Text("txtDataReceived").Contains("測定No=3B"))
        Threading.Thread.Sleep(100)
        P.Far(1).Write(second.Substring(88))
        Rig.WaitFor(Function() P.Text("txtDataReceived").Contains("測定No=3D" & vbCrLf & "湿度(%)=61.2"))
        Assert.Contains("気圧(hPa)=1008.0" & vbCrLf & "温度2(℃)=20.0", Split(P.Text("txtDataReceived"), "測定No=3D").Last())
        ' The first frame is shown once only.
        Assert.Single(Split(P.Text("txtDataReceived"), "湿度(%)=58.7").Skip(1))
    End Sub
End Class
