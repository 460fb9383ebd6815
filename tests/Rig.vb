' Runs Win-PingPong once for all tests, as the start command does: two pseudo-terminal pairs (socat)
' whose program-side ends are /dev/ttyUSBt1 and /dev/ttyUSBt2, the modem-line library (LD_PRELOAD,
' set by the test command) and the program started through the DataReceived stand-in. The tests
' play the radio and sensor side on the far ends.
Public Class Rig
    Implements IDisposable

    ' The data request that F4 to F7 send with TextBox2 at "01".
    Public Const Request As String = ":7880010001BB01CCCCDDDDEEEE1C" & vbCrLf
    Public ReadOnly Form As Form
    Public ReadOnly Far(2) As Device
    Private ReadOnly Socats As New List(Of Process)
    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "wpp-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        IO.Directory.CreateDirectory(Folder)
        For port As Integer = 1 To 2
            Dim farEnd As String = Folder & "/" & port
            Socats.Add(Process.Start("socat", "pty,raw,echo=0,link=" & PortName(port) & " pty,raw,echo=0,link=" & farEnd))
            WaitFor(Function() IO.File.Exists(farEnd))
            Far(port) = New Device(farEnd)
        Next
        Dim ui As New Threading.Thread(Sub() DataReceived.DataReceived.Main(New String() {}))
        ui.SetApartmentState(Threading.ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        WaitFor(Function() Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0).Visible)
        Form = Application.OpenForms(0)
        ' Collection windows of 61 ticks instead of 181.
        SetText("TextBox1", "1")
    End Sub

    Public Shared Function PortName(ByVal port As Integer) As String
        Return "/dev/ttyUSBt" & port
    End Function

    ''' <summary>
    ''' A control's name for port 1 or 2: txtData and txtData2, ButtonF1_1 and ButtonF1_2.
    ''' </summary>
    Public Shared Function Named(ByVal name As String, ByVal port As Integer) As String
        If name.StartsWith("Button") Then Return name & "_" & port
        Return If(port = 1, name, name & "2")
    End Function

    Public Sub Run(ByVal action As Action)
        [Get](Function()
                  action()
                  Return True
              End Function)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. A program that stopped answering fails the test instead of holding it.
    ''' </summary>
    Public Function [Get](Of T)(ByVal read As Func(Of T)) As T
        Dim pending As IAsyncResult = Form.BeginInvoke(read)
        If Not pending.AsyncWaitHandle.WaitOne(10000) Then Throw New TimeoutException("the program does not answer")
        Return CType(Form.EndInvoke(pending), T)
    End Function

    Public Function Ctl(ByVal name As String) As Control
        Return Form.Controls.Find(name, True)(0)
    End Function

    Public Function Text(ByVal name As String) As String
        Return [Get](Function() Ctl(name).Text)
    End Function

    Public Sub SetText(ByVal name As String, ByVal value As String)
        Run(Sub() Ctl(name).Text = value)
    End Sub

    Public Function Enabled(ByVal name As String) As Boolean
        Return [Get](Function() Ctl(name).Enabled)
    End Function

    Public Function Items(ByVal name As String) As List(Of String)
        Return [Get](Function() CType(Ctl(name), ComboBox).Items.Cast(Of String).ToList())
    End Function

    ''' <summary>
    ''' Clicks a button as a user would, after forgetting what the devices have received so far.
    ''' </summary>
    Public Sub Click(ByVal name As String)
        Far(1).Clear()
        Far(2).Clear()
        Run(Sub() CType(Ctl(name), Button).PerformClick())
    End Sub

    ''' <summary>
    ''' Connects a port that is closed to its pseudo-terminal through the program's own list.
    ''' </summary>
    Public Sub Connect(ByVal port As Integer)
        If Not Enabled(Named("btnConnect", port)) Then Return
        WaitFor(Function() Items(Named("lstCOMPorts", port)).Contains(PortName(port)))
        Run(Sub() CType(Ctl(Named("lstCOMPorts", port)), ComboBox).SelectedItem = PortName(port))
        Click(Named("btnConnect", port))
        Assert.True(Enabled(Named("btnClose", port)))
    End Sub

    ''' <summary>
    ''' Answers the save dialog of F4 to F7 as a user would, and returns the report it saved.
    ''' </summary>
    Public Function Report() As String
        Dim path As String = Folder & "/" & Guid.NewGuid().ToString("N") & ".txt"
        Dim dialog As Form = Nothing
        WaitFor(Function()
                    dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot Form)
                    Return dialog IsNot Nothing AndAlso dialog.Visible
                End Function, 30)
        dialog.Invoke(Sub()
                          Dim controls As List(Of Control) = All(dialog)
                          controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                          controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                      End Sub)
        ' The report is whole once the program has closed it.
        WaitFor(Function()
                    Using whole As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
                        Return True
                    End Using
                End Function)
        Return IO.File.ReadAllText(path)
    End Function

    ''' <summary>
    ''' Starts a collection on port 1 for the code in TextBox2, answers its request with the frames
    ''' and returns the lines of the report. TextBox2 goes back to "01" after the request.
    ''' </summary>
    Public Function Collect(ByVal button As String, ByVal frames As String,
                            Optional ByVal code As String = "01", Optional ByVal request As String = Request) As String()
        Connect(1)
        SetText("TextBox2", code)
        Try
            Click(button)
            Far(1).Expect(request)
        Finally
            SetText("TextBox2", "01")
        End Try
        Far(1).Write(frames)
        Return Split(Report(), vbCrLf)
    End Function

    Private Shared Function All(ByVal parent As Control) As List(Of Control)
        Dim found As New List(Of Control)
        For Each child As Control In parent.Controls
            found.Add(child)
            found.AddRange(All(child))
        Next
        Return found
    End Function

    ''' <summary>
    ''' A ':7881' frame: 42 header digits, then from offset 47 the period 3C, the old and new
    ''' numbers, humidity, temperature and the rest of the fields. The program reads no checksum,
    ''' so 00 stands for it.
    ''' </summary>
    Public Shared Function Frame(ByVal old As Integer, ByVal [new] As Integer, ByVal humidity As Integer, ByVal temperature As Integer,
                                 Optional ByVal rest As String = "00010002034100003FD0D5") As String
        Return ":7881" & New String("0"c, 42) & "003C" & old.ToString("X4") & [new].ToString("X4") &
            humidity.ToString("X4") & temperature.ToString("X4") & rest & "00" & vbCrLf
    End Function

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do
            Try
                If condition() Then Return
            Catch ex As Exception
                ' Read again: a form may have been opening or closing.
            End Try
            Threading.Thread.Sleep(20)
        Loop While Date.Now < deadline
        Throw New TimeoutException("waited " & seconds & " s")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Run(Sub() Form.Close())
        Finally
            For Each socat As Process In Socats
                socat.Kill()
            Next
            For port As Integer = 1 To 2
                IO.File.Delete(PortName(port))
            Next
            IO.Directory.Delete(Folder, True)
        End Try
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of Rig)
End Class

''' <summary>
''' The far end of one port: collects what the program sends, and Write plays the device.
''' </summary>
Public Class Device
    Private Shared ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)
    Private ReadOnly Received As New Text.StringBuilder
    Private ReadOnly Output As IO.FileStream

    Public Sub New(ByVal path As String)
        Output = New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
        Dim input As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
        Dim reader As New Threading.Thread(Sub() Read(input))
        reader.IsBackground = True
        reader.Start()
    End Sub

    Private Sub Read(ByVal input As IO.FileStream)
        Dim buffer(4095) As Byte
        Try
            Dim count As Integer = input.Read(buffer, 0, buffer.Length)
            Do While count > 0
                SyncLock Received
                    Received.Append(Latin1.GetString(buffer, 0, count))
                End SyncLock
                count = input.Read(buffer, 0, buffer.Length)
            Loop
        Catch ex As IO.IOException
            ' The pseudo-terminal closed.
        End Try
    End Sub

    Public Sub Write(ByVal text As String)
        Output.Write(Latin1.GetBytes(text), 0, text.Length)
        Output.Flush()
    End Sub

    Public Sub Clear()
        SyncLock Received
            Received.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Waits until the program has sent as much as expected, then checks all that it sent.
    ''' </summary>
    Public Sub Expect(ByVal expected As String)
        Rig.WaitFor(Function()
                        SyncLock Received
                            Return Received.Length >= expected.Length
                        End SyncLock
                    End Function)
        Threading.Thread.Sleep(50)
        SyncLock Received
            Assert.Equal(expected, Received.ToString())
            Received.Clear()
        End SyncLock
    End Sub
End Class
