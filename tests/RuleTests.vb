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
        ' The first repeat is judged against ST (500, 200), later ones against the row before; a
        ' lower old number is dropped.
        Dim lines() As String = P.Collect("ButtonF4_1", Rig.Frame(0, 9, 450, 260) & Rig.Frame(0, 9, 520, 150) & Rig.Frame(1, 9, 530, 210) &
                                          Rig.Frame(1, 9, 700, 300) & Rig.Frame(0, 9, 999, 999) & Rig.Frame(2, 3, 0, 0))
        Assert.Equal("3C" & vbTab & "0" & vbTab & "9" & vbTab & "520" & vbTab & "150", lines(1))
        Assert.Equal("3C" & vbTab & "1" & vbTab & "9" & vbTab & "530" & vbTab & "210", lines(2))
        Assert.StartsWith(vbTab & vbTab, lines(3))
    End Sub

    <Fact>
    Public Sub Collection_CutFrameTakesA65535Row_AndTheRunIsRequestedAgain()
        P.Connect(1)
        P.Click("ButtonF7_1")
        P.Far(1).Expect(Rig.Request)
        ' The last frame is cut short, so its numbers are not consecutive.
        P.Far(1).Write(Rig.Frame(3, 9, 500, 200) & ":78810000000000")
        P.Far(1).Expect(Rig.Request)
        P.Far(1).Write(Rig.Frame(0, 1, 400, 180))
        Dim lines() As String = Split(P.Report(), vbCrLf)
        Assert.Equal("3C" & vbTab & "3" & vbTab & "9" & vbTab & "50.0" & vbTab & "20.0" & vbTab & "1" & vbTab & "2" & vbTab & "30.1" & vbTab & "1008.0" & vbTab & "20.0", lines(1))
        Assert.StartsWith("FFFF" & vbTab & "FFFF" & vbTab & "FFFF" & vbTab & "6553.5" & vbTab & "6553.5" & vbTab & "65535" & vbTab & "65535" & vbTab, lines(2))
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
        P.Far(1).Write(Rig.Frame(&H3A, &H3B, 587, 201) & second.Substring(0, 40))
        Rig.WaitFor(Function() P.Text("txtDataReceived").Contains("測定No=3B"))
        Threading.Thread.Sleep(100)
        P.Far(1).Write(second.Substring(40))
        Rig.WaitFor(Function() P.Text("txtDataReceived").Contains("測定No=3D" & vbCrLf & "湿度(%)=61.2"))
        ' The first frame is shown once only.
        Assert.Single(Split(P.Text("txtDataReceived"), "湿度(%)=58.7").Skip(1))
    End Sub
End Class
