''' <summary>
''' Drives one serial line by hand: on load the captions come from the language file, Connect
''' reopens the shared spComPort under the typed name, and Read and Write pass the typed window
''' number to ReadWin and WriteWin on that port.
''' </summary>
Public Class FormMain
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        FormLanguage.sLanguageControl(Me)
    End Sub

    Private Sub btnConnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConnect.Click
        Try
            ' Closing first lets Connect switch names, as PortName cannot be set on an open port.
            If spComPort.IsOpen Then spComPort.Close()
            spComPort.PortName = txtPort.Text
            spComPort.Open()
        Catch ex As Exception
            MessageBox.Show(FormLanguage.fMsg("20054", "Cannot open port #1", txtPort.Text), "CapUpgrader", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub btnRead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRead.Click
        Dim strValue As String = ""
        ' Val gives 0 for text that is not a number; the box changes only when ReadWin returns 0.
        If ReadWin(spComPort, Val(txtWindow.Text), strValue) = 0 Then txtValue.Text = strValue
    End Sub

    Private Sub btnWrite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWrite.Click
        WriteWin(spComPort, Val(txtWindow.Text), txtValue.Text)
    End Sub
End Class
