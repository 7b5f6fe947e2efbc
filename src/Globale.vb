' Holds shared settings and a serial protocol for reading and writing numbered windows on a device
' at intAddress485. ReadWin and WriteWin send a frame from MakeReadFrame or MakeWriteFrame on the
' port passed in, then decode the reply with fGetResponce. fGetResponce takes characters through
' fGetchar, which always reads the module-level spComPort. Results are -1 for timeout, 0 for data
' and positive for a reply code; ReadWin adds -2 for non-ASCII data.
Imports System.IO.Ports
Imports System.Text
Imports System.Threading

Module Globale
    ''' <summary>
    ''' Substitution alphabet for fCripta and fDeCripta: position p stands for the character with
    ''' code p + 31.
    ''' </summary>
    Private Const Chiave As String = "!àéèìòù°+*]-.,;QWERTYUIOPASDFGHJKLZXCVBNM:_£$%&/()=?123456789qwertyuiopasdfghjklzxcvbnm<>{}"
    Public strLanguage As String = "ENG"

    Public spComPort As New SerialPort

    Public boolEepromFunction As Boolean
    Public boolErrorImport As Boolean
    Public intAddress485 As Integer
    Public intFlagPrg As Integer
    Public intTimeout As Integer

    Public strNomePrgFile As String
    Public strNomeParFile As String
    Public strComPortParam As String
    Public strBootType As String
    Public strCRC As String

    Public Function fCripta(ByVal Testo As String) As String
        Dim i As Short
        For i = 1 To Len(Testo)
            ' A character with code c becomes the character at position c - 31 of Chiave, so a
            ' space (32) takes the first one; codes below 32 make Mid$ throw, codes past the key's
            ' length add nothing.
            fCripta = fCripta & Mid$(Chiave, Asc(Mid$(Testo, i, 1)) - 31, 1)
        Next
    End Function

    Public Function fDeCripta(ByVal Testo As String) As String
        Dim i As Integer
        For i = 1 To Len(Testo)
            ' Inverse of fCripta: InStr gives the position in Chiave and adding 31 restores the
            ' code; a character absent from the key gives InStr 0, hence code 31.
            fDeCripta = fDeCripta & Chr(InStr(Chiave, Mid$(Testo, i, 1)) + 31)
        Next i
    End Function

    Public Function fWaitMenu(ByRef spCom As SerialPort) As String
        Dim StartTime As New Stopwatch
        Dim strBuffer As String
        strBuffer = ""

        With StartTime
            .Start()
            ' Polls for up to three seconds, collecting all input, until " :" or "? " appears;
            ' DoEvents keeps the UI alive. An empty result means no prompt came.
            Do While .ElapsedMilliseconds < 3000
                strBuffer = strBuffer & spCom.ReadExisting
                If strBuffer.Contains("? ") Or strBuffer.Contains(" :") Then
                    fWaitMenu = strBuffer
                    Exit Function
                End If
                Application.DoEvents()
            Loop
            .Stop()
            fWaitMenu = ""
        End With
    End Function

    Public Function ReadWin(ByRef spCom As SerialPort, ByRef wnumber As Short, ByRef Value As String, Optional ByRef SilentMode As Boolean = False) As Short
        Dim ris As Short
        Dim i As Short

        spCom.DiscardInBuffer()
        spCom.WriteTimeout = 2000
        ' Up to four attempts in all, each after discarding stale input so an old reply is not
        ' taken for the new one.
        spCom.Write(MakeReadFrame(wnumber))

        ris = fGetResponce(spCom, Value)

        If ris = -1 Then
            spCom.DiscardInBuffer()
            spCom.Write(MakeReadFrame(wnumber))
            ris = fGetResponce(spCom, Value)
        End If

        If ris = -1 Then
            spCom.DiscardInBuffer()
            spCom.Write(MakeReadFrame(wnumber))
            ris = fGetResponce(spCom, Value)
        End If

        If ris = -1 Then
            spCom.DiscardInBuffer()
            spCom.Write(MakeReadFrame(wnumber))
            ris = fGetResponce(spCom, Value)
        End If

        If ris = -1 Then
            If Not SilentMode Then MessageBox.Show(FormLanguage.fMsg("20044", "Timeout on WIN#1", wnumber.ToString("000")), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            If ris = 0 Then
                For i = 1 To Len(Value)
                    ' Any character outside codes 32 to 127 rejects the data as -2.
                    If Asc(Mid(Value, i, 1)) < 32 Or Asc(Mid(Value, i, 1)) > 127 Then
                        If Not SilentMode Then MessageBox.Show(FormLanguage.fMsg("20045", "Data Error on WIN#1§[Non ASCII chars]", wnumber.ToString("00")), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ris = -2
                        Exit For
                    End If
                Next i
            Else
                If Not SilentMode Then MessageBox.Show(FormLanguage.fMsg("20046", "NACK code #1 on WIN#2", NackString(ris), wnumber.ToString("00")), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

        ReadWin = ris
    End Function

    Private Function MakeReadFrame(ByRef wnumber As Short) As String
        Dim temp As String

        temp = ""
        temp = temp & Chr(&H2)
        ' Layout: STX, 128 + intAddress485 as a character, window as three digits, "0" for read
        ' ("1" plus the value for write), ETX, checksum. Example: address 1, window 42 gives
        ' Chr(2), ChrW(129), "042", "0", Chr(3).
        temp = temp & ChrW(128 + intAddress485)
        temp = temp & wnumber.ToString("000")
        temp = temp & "0"
        temp = temp & Chr(&H3)

        MakeReadFrame = temp & fCks(temp)
    End Function

    Private Function MakeWriteFrame(ByRef wnumber As Short, ByRef Value As String) As String
        Dim temp As String

        temp = ""
        temp = temp & Chr(&H2)
        temp = temp & ChrW(128 + intAddress485)
        temp = temp & wnumber.ToString("000")
        temp = temp & "1"
        temp = temp & Value
        temp = temp & Chr(&H3)
        MakeWriteFrame = temp & fCks(temp)
    End Function

    Public Function fGetResponce(ByRef spCom As SerialPort, ByRef Value As String) As Short
        Dim ris As Integer
        Dim ch As Integer
        Dim temp As String
        Dim Timeout As New Stopwatch
        Dim Stato As Integer

        temp = ""

        ris = 0

        Try
            Timeout.Start()
            Do
                'Timeout controllo carattere
                ch = fGetchar()
                ' Start on a running Stopwatch does not reset it, so the 500 ms limit covers the
                ' whole reply rather than each gap.
                Timeout.Start()
                'Analisi risposta finestra
                Select Case Stato
                    Case 1
                        'Stato(1) lettura dati
                        If ch = 3 Then
                            Stato = 2
                        Else
                            If ch = 13 Then
                                ris = 1
                            Else
                                ' A -1 from fGetchar here makes Chr throw, which the Catch turns
                                ' into a -1 result.
                                temp = temp & Chr(ch)
                            End If
                        End If
                    Case 2
                        'Stato(2) attesa checksum
                        Stato = 3
                    Case 3
                        'Stato(3) attesa <CR>
                        ris = 1
                    Case 0
                        'Stato(0) attesa risposta
                End Select

                'Identificazione stato iniziale
                If ch = 2 Then temp = "" : Stato = 1
                ' Like STX (2), TAB (9) restarts collection; both checks run after the Select, so
                ' the start character is never stored.
                If ch = 9 Then temp = "" : Stato = 1
                'Timeout ricezione finestra
                If Timeout.ElapsedMilliseconds > 500 Then
                    ris = -1
                End If
            Loop Until ris <> 0
            Timeout.Stop()

            'Verifica correttezza risposta    
            If temp = "" Then ris = -1
            If ris = 1 Then
                ' A two-character reply is a bare code, returned as the second character's code,
                ' e.g. 6, which WriteWin treats as OK. Longer replies return 0 with the text from
                ' the sixth character on, trimmed; Mid clamps the length Len - 4.
                If Len(temp) = 2 Then
                    Value = ""
                    fGetResponce = Asc(Mid(temp, 2, 1))
                Else
                    fGetResponce = 0
                    Value = Trim(Mid(temp, 6, Len(temp) - 4))
                End If
            Else
                fGetResponce = -1
                Value = ""
            End If

        Catch e As Exception
            fGetResponce = -1
            Value = ""
        End Try

    End Function

    Private Function fGetchar() As Integer
        Dim ch As Integer

        Try
            'Ricezione carattere
            Dim Timeout As New Stopwatch
            Timeout.Start()
            Do
            Loop Until spComPort.BytesToRead >= 1 Or Timeout.ElapsedMilliseconds >= 500

            ' Waits up to 500 ms for a character on spComPort; -1 means nothing arrived, and an
            ' exception disposes the port and also yields -1.
            If spComPort.BytesToRead > 0 Then
                ch = spComPort.ReadChar
            Else
                ch = -1
            End If
            Timeout.Stop()
        Catch ex As Exception
            spComPort.Dispose()
            ch = -1
        End Try

        fGetchar = ch
    End Function

    Private Function fCks(ByVal msg As String) As String
        Dim sum As Integer
        Dim ck As Byte

        sum = 0
        ' XOR of every character after STX, ETX included, as two hex digits. Example: Chr(2) & "A"
        ' & Chr(3) gives 65 Xor 3 = 66, "42"; a sum of 5 pads to "05".
        For ck = 2 To Len(msg)
            sum = sum Xor Asc(Mid(msg, ck, 1))
        Next ck

        fCks = "0" & Hex(sum)
        fCks = fCks.Substring(fCks.Length - 2)
    End Function

    Public Function WriteWin(ByRef spCom As SerialPort, ByRef wnumber As Short, ByRef Value As String, Optional ByRef SilentMode As Boolean = False) As Short
        Dim ris As Short
        Dim strResponse As String = ""

        spCom.DiscardInBuffer()
        spCom.Write(MakeWriteFrame(wnumber, Value))

        ris = fGetResponce(spCom, strResponse)

        If ris = -1 Then
            spCom.DiscardInBuffer()
            spCom.Write(MakeWriteFrame(wnumber, Value))
            ris = fGetResponce(spCom, strResponse)
        End If

        If Not SilentMode Then
            ' Code 6 is success, 50 to 53 have their own messages and other codes appear in hex; a
            ' data reply (0) shows nothing.
            If ris > 0 Then
                Select Case ris
                    Case 6
                        'OK
                    Case 50
                        MessageBox.Show(FormLanguage.fMsg("20049", "Unknown window: WIN#1", wnumber.ToString("00")), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case 51
                        MessageBox.Show(FormLanguage.fMsg("20050", "Data type error: WIN#1", wnumber.ToString("00")), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case 52
                        MessageBox.Show(FormLanguage.fMsg("20051", "Out of range: WIN#1", wnumber.ToString("00")), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case 53
                        MessageBox.Show(FormLanguage.fMsg("20052", "Window disabled: WIN#1", wnumber.ToString("00")), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case Else
                        MessageBox.Show(FormLanguage.fMsg("20046", "NACK code #1 on WIN#2", NackString(ris), wnumber.ToString("00")), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Select
            Else
                If ris = -1 Then
                    MessageBox.Show(FormLanguage.fMsg("20044", "Timeout on WIN#1", wnumber.ToString("00")), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    If ris = 0 Then
                    Else
                        MessageBox.Show(FormLanguage.fMsg("20046", "NACK code #1 on WIN#2", NackString(ris), wnumber.ToString("00")), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End If
        End If

        WriteWin = ris
    End Function

    Private Function NackString(ByRef nk As Short) As String
        NackString = Hex(nk)
    End Function

    ''' <summary>
    ''' Position of the nth case-insensitive occurrence of Str2, searching from Start. For example,
    ''' InstrN("a,b,c", ",", 2) = 4. If any search finds nothing, the result is 0.
    ''' </summary>
    Public Function InstrN(ByRef Str1 As String, ByRef Str2 As String, ByRef n As Short, Optional ByRef Start As Object = &H1) As Integer
        Dim i As Integer
        Dim temp As Integer

        temp = Start
        For i = 0 To n - 1
            ' Adding 1 starts the next search past the match; a failed InStr gives 0, so temp
            ' becomes 1, the loop ends and the result is 0.
            temp = InStr(temp, Str1, Str2, vbTextCompare) + 1
            If temp = 1 Then Exit For
        Next
        InstrN = temp - 1
    End Function

    Public Sub sUpdatePar(ByVal strParam As String, ByVal strValue As String, ByVal intPosChar As Integer, ByRef intHeaderPos As Integer, ByRef lbListBox As ListBox)
        Dim intPos As Integer = -1
        Dim strParValue As String = ""
        Dim strTemp As String

        Try
            ' The two characters at intPosChar form a big-endian 16-bit number: codes 1 and 44
            ' give "256", then "256" + 44 is numeric addition, storing "300".
            strParValue = strParValue & (Asc(strValue.Substring(intPosChar, 1)) * 256)
            strParValue = strParValue + Asc(strValue.Substring(intPosChar + 1, 1))

            ' The first item from intHeaderPos containing strParam is taken, and intHeaderPos then
            ' moves past it, so successive calls walk forward. With no match intPos stays -1 and
            ' indexing throws, reported as not found with boolErrorImport set.
            For i As Integer = intHeaderPos To lbListBox.Items.Count - 1
                If lbListBox.Items(i).ToString.Contains(strParam) Then
                    intPos = i
                    Exit For
                End If
            Next

            strTemp = lbListBox.Items(intPos).ToString()
            lbListBox.Items.RemoveAt(intPos)
            Dim lvi As ListViewItem
            lvi = New ListViewItem
            lvi.Text = "Test"
            lvi.ForeColor = Color.LightCoral
            lbListBox.Items.Insert(intPos, lvi)
            ' The text after the last comma is replaced, e.g. "P12,Speed,100" becomes
            ' "P12,Speed,300".
            lbListBox.Items(intPos) = strTemp.Substring(0, strTemp.LastIndexOf(",") + 1) + strParValue

            intHeaderPos = intPos + 1
        Catch ex As Exception
            MessageBox.Show(FormLanguage.fMsg("20053", "Parameter not found: #1 ", strParam), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            boolErrorImport = True
        End Try
    End Sub

    Private Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer

    Public Sub sWait(ByVal interval As Integer)
        Dim sw = New Stopwatch
        sw.Start()
        ' Waits while still pumping messages, so UI events and timers keep running during the
        ' delay.
        Do While sw.ElapsedMilliseconds < interval
            Application.DoEvents()
        Loop
        sw.Stop()
    End Sub
End Module
