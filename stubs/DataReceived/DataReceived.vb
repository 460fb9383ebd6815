' Stand-in for the DataReceived event of the .NET Framework's SerialPort, which Mono's SerialPort
' never raises. It starts Win-PingPong through its own entry point (My.MyApplication.Main) and, on
' one worker thread, raises DataReceived for each open SerialPort of the program's open forms while
' that port holds unread bytes.
Public Module DataReceived
    Sub Main(ByVal args() As String)
        Start()
        GetType(Global.Win_PingPong.Form1).Assembly.EntryPoint.Invoke(Nothing, New Object() {args})
    End Sub

    ''' <summary>
    ''' Starts the worker thread that raises the event.
    ''' </summary>
    Public Sub Start()
        Dim worker As New Threading.Thread(AddressOf Raise)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Sub Raise()
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        ' Both are internal in Mono, as SerialPort raises the event itself on the .NET Framework.
        Dim onDataReceived As MethodInfo = GetType(SerialPort).GetMethod("OnDataReceived", flags, Nothing, New Type() {GetType(SerialDataReceivedEventArgs)}, Nothing)
        Dim chars As Object = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), flags, Nothing, New Object() {SerialData.Chars}, Nothing)
        Do
            Threading.Thread.Sleep(5)
            Try
                For Each form As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    For Each field As FieldInfo In form.GetType().GetFields(flags)
                        If field.FieldType Is GetType(SerialPort) Then
                            Dim port As SerialPort = field.GetValue(form)
                            If port IsNot Nothing AndAlso port.IsOpen AndAlso port.BytesToRead > 0 Then
                                onDataReceived.Invoke(port, New Object() {chars})
                            End If
                        End If
                    Next
                Next
            Catch ex As Exception
                ' A form or port that closed meanwhile is looked at again on the next pass.
            End Try
        Loop
    End Sub
End Module
