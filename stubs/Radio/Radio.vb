' Stand-in for the two radio modules and the sensor node on the far ends of Win-PingPong's two
' serial ports. What the program writes on one port comes out of the other, except a data request,
' a line that starts ":7880" with the command byte "BB", which the sensor answers on the same port
' with the next few records of its log as ":7881" frames.
' Arguments: the far end of port 1, the far end of port 2, the log (42 hex digits a record a line).
Module Radio
    Const PerAnswer As Integer = 4
    ' The digits between "7881" and the fields; the program does not read them.
    Const Header As String = "000000000000000000000000000000000000000000"
    Dim Records() As String
    Dim NextRecord As Integer = 0
    ' Each far end is opened twice, once to read and once to write, as both go on at once.
    Dim Ins(1), Outs(1) As IO.FileStream
    Dim Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    Sub Main(ByVal args() As String)
        Records = IO.File.ReadAllLines(args(2)).Where(Function(line) line.Trim() <> "" AndAlso Not line.StartsWith("#")).ToArray()
        For i As Integer = 0 To 1
            Ins(i) = New IO.FileStream(args(i), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
            Outs(i) = New IO.FileStream(args(i), IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
        Next
        Dim second As New Threading.Thread(Sub() Relay(1, 0))
        second.Start()
        Relay(0, 1)
    End Sub

    Private Sub Relay(ByVal source As Integer, ByVal target As Integer)
        Dim buffer(4095) As Byte
        Dim count As Integer = Ins(source).Read(buffer, 0, buffer.Length)
        Do While count > 0
            For Each line As String In Text.RegularExpressions.Regex.Split(Latin1.GetString(buffer, 0, count), "(?<=\n)")
                If line.StartsWith(":7880") AndAlso Mid(line, 12, 2) = "BB" Then
                    Answer(source)
                ElseIf line <> "" Then
                    Send(target, line)
                End If
            Next
            count = Ins(source).Read(buffer, 0, buffer.Length)
        Loop
    End Sub

    ' The next few records; after the last one the next request starts again from the first.
    Private Sub Answer(ByVal port As Integer)
        SyncLock Records
            Dim last As Integer = Math.Min(NextRecord + PerAnswer, Records.Length)
            For i As Integer = NextRecord To last - 1
                Send(port, Frame(Records(i).Trim()))
            Next
            NextRecord = If(last = Records.Length, 0, last)
        End SyncLock
    End Sub

    ' ':', "7881", header and fields, the two-digit checksum that makes all bytes sum to 0 mod 256, CRLF.
    Private Function Frame(ByVal record As String) As String
        Dim body As String = "7881" & Header & record
        Dim sum As Integer = 0
        For i As Integer = 0 To body.Length - 2 Step 2
            sum += Convert.ToInt32(body.Substring(i, 2), 16)
        Next
        Return ":" & body & ((256 - (sum And &HFF)) And &HFF).ToString("X2") & vbCrLf
    End Function

    Private Sub Send(ByVal port As Integer, ByVal text As String)
        SyncLock Outs(port)
            Outs(port).Write(Latin1.GetBytes(text), 0, text.Length)
            Outs(port).Flush()
        End SyncLock
    End Sub
End Module
