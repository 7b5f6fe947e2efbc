<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.grpWindow = New System.Windows.Forms.GroupBox()
        Me.lblWindow = New System.Windows.Forms.Label()
        Me.txtWindow = New System.Windows.Forms.TextBox()
        Me.lblValue = New System.Windows.Forms.Label()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.btnRead = New System.Windows.Forms.Button()
        Me.btnWrite = New System.Windows.Forms.Button()
        Me.grpWindow.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(12, 15)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(80, 20)
        Me.lblPort.Text = "Port"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(98, 12)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(160, 20)
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(264, 10)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(90, 24)
        Me.btnConnect.Text = "Connect"
        '
        'grpWindow
        '
        Me.grpWindow.Controls.Add(Me.lblWindow)
        Me.grpWindow.Controls.Add(Me.txtWindow)
        Me.grpWindow.Controls.Add(Me.lblValue)
        Me.grpWindow.Controls.Add(Me.txtValue)
        Me.grpWindow.Controls.Add(Me.btnRead)
        Me.grpWindow.Controls.Add(Me.btnWrite)
        Me.grpWindow.Location = New System.Drawing.Point(12, 44)
        Me.grpWindow.Name = "grpWindow"
        Me.grpWindow.Size = New System.Drawing.Size(342, 90)
        Me.grpWindow.Text = "Window"
        '
        'lblWindow
        '
        Me.lblWindow.Location = New System.Drawing.Point(6, 24)
        Me.lblWindow.Name = "lblWindow"
        Me.lblWindow.Size = New System.Drawing.Size(80, 20)
        Me.lblWindow.Text = "Number"
        '
        'txtWindow
        '
        Me.txtWindow.Location = New System.Drawing.Point(86, 21)
        Me.txtWindow.Name = "txtWindow"
        Me.txtWindow.Size = New System.Drawing.Size(60, 20)
        '
        'lblValue
        '
        Me.lblValue.Location = New System.Drawing.Point(6, 56)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(80, 20)
        Me.lblValue.Text = "Value"
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(86, 53)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(154, 20)
        '
        'btnRead
        '
        Me.btnRead.Location = New System.Drawing.Point(246, 19)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(90, 24)
        Me.btnRead.Text = "Read"
        '
        'btnWrite
        '
        Me.btnWrite.Location = New System.Drawing.Point(246, 51)
        Me.btnWrite.Name = "btnWrite"
        Me.btnWrite.Size = New System.Drawing.Size(90, 24)
        Me.btnWrite.Text = "Write"
        '
        'FormMain
        '
        Me.ClientSize = New System.Drawing.Size(366, 146)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.grpWindow)
        Me.Name = "FormMain"
        Me.Text = "FormMain"
        Me.grpWindow.ResumeLayout(False)
        Me.grpWindow.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents grpWindow As System.Windows.Forms.GroupBox
    Friend WithEvents lblWindow As System.Windows.Forms.Label
    Friend WithEvents txtWindow As System.Windows.Forms.TextBox
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents btnWrite As System.Windows.Forms.Button
End Class
