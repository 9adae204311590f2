<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.timerScan = New System.Windows.Forms.Timer
        Me.label3 = New System.Windows.Forms.Label
        Me.txtChannelNumber = New System.Windows.Forms.TextBox
        Me.btDisconnect = New System.Windows.Forms.Button
        Me.btConnect = New System.Windows.Forms.Button
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.txtIP = New System.Windows.Forms.TextBox
        Me.label2 = New System.Windows.Forms.Label
        Me.label1 = New System.Windows.Forms.Label
        Me.DataGrid1 = New System.Windows.Forms.DataGrid
        Me.SuspendLayout()
        '
        'timerScan
        '
        Me.timerScan.Interval = 1000
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(4, 63)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(98, 22)
        Me.label3.Text = "Total Channel:"
        '
        'txtChannelNumber
        '
        Me.txtChannelNumber.Location = New System.Drawing.Point(105, 63)
        Me.txtChannelNumber.Name = "txtChannelNumber"
        Me.txtChannelNumber.Size = New System.Drawing.Size(92, 23)
        Me.txtChannelNumber.TabIndex = 36
        Me.txtChannelNumber.Text = "10"
        '
        'btDisconnect
        '
        Me.btDisconnect.Enabled = False
        Me.btDisconnect.Location = New System.Drawing.Point(203, 53)
        Me.btDisconnect.Name = "btDisconnect"
        Me.btDisconnect.Size = New System.Drawing.Size(96, 32)
        Me.btDisconnect.TabIndex = 35
        Me.btDisconnect.Text = "Disconnect"
        '
        'btConnect
        '
        Me.btConnect.Location = New System.Drawing.Point(203, 9)
        Me.btConnect.Name = "btConnect"
        Me.btConnect.Size = New System.Drawing.Size(96, 32)
        Me.btConnect.TabIndex = 34
        Me.btConnect.Text = "Connect"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(105, 35)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(92, 23)
        Me.txtPort.TabIndex = 33
        Me.txtPort.Text = "502"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(105, 9)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Size = New System.Drawing.Size(92, 23)
        Me.txtIP.TabIndex = 32
        Me.txtIP.Text = "10.1.0.5"
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(54, 35)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(42, 22)
        Me.label2.Text = "Port :"
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(17, 9)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(82, 22)
        Me.label1.Text = "IP address :"
        '
        'DataGrid1
        '
        Me.DataGrid1.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.DataGrid1.Location = New System.Drawing.Point(3, 96)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.Size = New System.Drawing.Size(298, 112)
        Me.DataGrid1.TabIndex = 39
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(304, 209)
        Me.Controls.Add(Me.DataGrid1)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.txtChannelNumber)
        Me.Controls.Add(Me.btDisconnect)
        Me.Controls.Add(Me.btConnect)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.txtIP)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label1)
        Me.Name = "Form1"
        Me.Text = "Input_Register_Modbus_RTU_Demo"
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents timerScan As System.Windows.Forms.Timer
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents txtChannelNumber As System.Windows.Forms.TextBox
    Private WithEvents btDisconnect As System.Windows.Forms.Button
    Private WithEvents btConnect As System.Windows.Forms.Button
    Private WithEvents txtPort As System.Windows.Forms.TextBox
    Private WithEvents txtIP As System.Windows.Forms.TextBox
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid

End Class
