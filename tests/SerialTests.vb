' Uses the pairs that stubs/with-device.sh makes: TS620_PORT, answered by the device stand-in,
' and TS620_WIRE, whose other end TS620_PEER the test plays.
Public Class SerialTests
    Implements IDisposable
    ''' <summary>
    ''' Latin-1 maps each byte to one character and back; the 2000 ms timeout makes a lost frame
    ''' fail instead of hang.
    ''' </summary>
    Private ReadOnly spPeer As New SerialPort(Environment.GetEnvironmentVariable("TS620_PEER")) With {.Encoding = Text.Encoding.GetEncoding(28591), .ReadTimeout = 2000}

    Sub New()
        ' Each test gets a new instance, so spComPort goes back on the wire even after a test
        ' moved it; the discards drop bytes left by earlier tests.
        If spComPort.IsOpen Then spComPort.Close()
        spComPort.PortName = Environment.GetEnvironmentVariable("TS620_WIRE")
        spComPort.Open()
        spComPort.DiscardInBuffer()
        spPeer.Open()
        spPeer.DiscardInBuffer()
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        spPeer.Close()
    End Sub

    ' Plays the device: takes one request frame, answers it with strReply and returns the frame.
    Private Function Answer(ByVal strReply As String) As Task(Of String)
        Return Task.Run(Function()
                            ' ReadTo consumes but drops the ETX, so it is added back before the
                            ' two checksum characters.
                            Dim strFrame As String = spPeer.ReadTo(ChrW(3)) & ChrW(3) & ChrW(spPeer.ReadChar()) & ChrW(spPeer.ReadChar())
                            spPeer.Write(strReply)
                            Return strFrame
                        End Function)
    End Function

    <Fact>
    Public Sub FormMainWritesAndReadsAWindowOfTheDevice()
        Using boxes As New MessageBoxCloser, frm As New FormMain
            frm.Show()
            frm.txtPort.Text = "/nonexistent/port"
            frm.btnConnect.PerformClick()
            ' The bad name makes Connect show one box; the count staying 1 below shows the write
            ' and read raised none.
            Assert.Equal(1, boxes.intClosed)
            frm.txtPort.Text = Environment.GetEnvironmentVariable("TS620_PORT")
            frm.btnConnect.PerformClick()
            frm.txtWindow.Text = "10"
            frm.txtValue.Text = "250"
            frm.btnWrite.PerformClick()
            frm.txtValue.Text = ""
            frm.btnRead.PerformClick()
            Assert.Equal("250", frm.txtValue.Text)
            Assert.Equal(1, boxes.intClosed)
        End Using
        Assert.Equal(50, WriteWin(spComPort, 99, "1", True))
        Assert.Equal(50, ReadWin(spComPort, 99, "", True))
    End Sub

    <Fact>
    Public Sub ReadWinSendsAFrameAndTakesTheValueOfTheReply()
        Dim tskDevice As Task(Of String) = Answer(ChrW(2) & "?0120 42 " & ChrW(3) & "00")
        Dim strValue As String = ""
        Assert.Equal(0, ReadWin(spComPort, 12, strValue, True))
        Assert.Equal("42", strValue)
        Dim strFrame As String = tskDevice.Result
        Dim intSum As Integer = 0
        For Each ch As Char In strFrame.Substring(1, 6)
            intSum = intSum Xor AscW(ch)
        Next
        Assert.Equal(ChrW(2), strFrame(0))
        ' A read of window 12 goes out as address, "0120" and ETX, then the XOR of those six
        ' characters as two hex digits.
        Assert.Equal("0120" & ChrW(3) & intSum.ToString("X2"), strFrame.Substring(2))
        ' Tab and carriage return in place of STX and ETX, with no checksum, are still taken as a
        ' frame.
        Answer(vbTab & "?0120 43" & vbCr)
        Assert.Equal(0, ReadWin(spComPort, 12, strValue, True))
        Assert.Equal("43", strValue)
    End Sub

    <Fact>
    Public Sub ReadWinReportsBadRepliesAndSilence()
        Answer(ChrW(2) & "?0120" & "4" & ChrW(1) & ChrW(3) & "00")
        Assert.Equal(-2, ReadWin(spComPort, 12, "", True))
        ' A status character where the window should be is returned as its code, here 21; with
        ' nothing answering, -1 follows.
        Answer(ChrW(2) & "?" & ChrW(21) & ChrW(3) & "00")
        Assert.Equal(21, ReadWin(spComPort, 12, "", True))
        Assert.Equal(-1, ReadWin(spComPort, 12, "", True))
    End Sub

    <Fact>
    Public Sub WaitMenuReturnsTheTextUpToAPrompt()
        spPeer.Write("Menu" & vbCrLf & "Choice? ")
        Assert.Equal("Menu" & vbCrLf & "Choice? ", fWaitMenu(spComPort))
        spPeer.Write("Address :")
        Assert.Equal("Address :", fWaitMenu(spComPort))
        ' About 3.5 s of dots with no prompt: fWaitMenu gives up with "", and the wait keeps the
        ' writer from outliving the test.
        Dim tskNoPrompt As Task = Task.Run(Sub()
                                               For i As Integer = 1 To 70
                                                   spPeer.Write(".")
                                                   Threading.Thread.Sleep(50)
                                               Next
                                           End Sub)
        Assert.Equal("", fWaitMenu(spComPort))
        tskNoPrompt.Wait()
    End Sub
End Class
