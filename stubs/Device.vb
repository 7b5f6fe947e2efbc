' Stand-in for the TS620 device: answers the window protocol on the serial line named by the
' first argument (one end of a socat pseudo-terminal pair), from a table of windows in memory.
Module Device
    Private ReadOnly Windows As New Dictionary(Of String, String) From {
        {"001", "TS620"}, {"002", "1.04"}, {"010", "120"}, {"011", "80"}}

    Sub Main(ByVal args() As String)
        Dim spPort As New SerialPort(args(0))
        spPort.Encoding = System.Text.Encoding.GetEncoding(28591)
        spPort.Open()
        Dim strFrame As String = ""
        Do
            Dim ch As Char = ChrW(spPort.ReadByte())
            If ch = ChrW(2) Then strFrame = ""
            strFrame &= ch
            Dim intEtx As Integer = strFrame.IndexOf(ChrW(3))
            If intEtx > 5 AndAlso strFrame.Length = intEtx + 3 Then
                If strFrame.Substring(intEtx + 1) = Checksum(strFrame.Substring(0, intEtx + 1)) Then
                    spPort.Write(Reply(strFrame.Substring(1, intEtx - 1)))
                End If
                strFrame = ""
            End If
        Loop
    End Sub

    ' Address, three window digits, "0" or "1", then the value of a write.
    Private Function Reply(ByVal strRequest As String) As String
        Dim strWindow As String = strRequest.Substring(1, 3)
        Dim strBody As String = strRequest.Substring(0, 1)
        If Not Windows.ContainsKey(strWindow) Then
            strBody &= "2"
        ElseIf strRequest.Substring(4, 1) = "1" Then
            Windows(strWindow) = strRequest.Substring(5)
            strBody &= ChrW(6)
        Else
            strBody &= strWindow & "0" & Windows(strWindow)
        End If
        Dim strFrame As String = ChrW(2) & strBody & ChrW(3)
        Return strFrame & Checksum(strFrame)
    End Function

    ' XOR of every character after STX, ETX included, as two uppercase hex digits.
    Private Function Checksum(ByVal strFrame As String) As String
        Dim intSum As Integer = 0
        For Each ch As Char In strFrame.Substring(1)
            intSum = intSum Xor AscW(ch)
        Next
        Return intSum.ToString("X2")
    End Function
End Module
