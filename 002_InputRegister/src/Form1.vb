' Polls a Modbus TCP slave for input registers on a timer and shows each value in a grid. Connect
' opens the socket, builds the master, locks the channel count and adds one zeroed row per channel
' before polling starts. Each tick reads registers from address 0 into those rows by position.
' Disconnect, or any polling error, closes the socket, stops the timer and clears the rows.
Imports System
Imports System.Net.Sockets
Imports System.Net
Imports System.Data
Imports Modbus.Device


Public Class Form1

    Private masterTcpClient As TcpClient
    Private master As  ModbusIpMaster
    Private points As DataTable = New DataTable("Points")
    Private tableStyle As DataGridTableStyle = New DataGridTableStyle()
    

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try 
            points.Columns.Add(New DataColumn("Channel", GetType(Integer)))
            points.Columns.Add(New DataColumn("Value", GetType(Integer)))
            DataGrid1.DataSource = points
            ' This matches the DataTable name "Points", so the grid applies this style to the
            ' bound table.
            tableStyle.MappingName = "Points"
            DataGrid1.TableStyles.Add(tableStyle)
        Catch ex As Exception
            DataGrid1.TableStyles("Points").Dispose()
            tableStyle.Dispose()
        End Try
    End Sub

    Private Sub timerScan_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerScan.Tick
        Try
            Dim slaveId As Byte = 1
            Dim startAddress As UInt16 = 0
            ' The channel box stays disabled while connected, so this count equals the rows added
            ' at connect; "8" reads registers 0-7 into rows 0-7.
            Dim numberOfPoints As UInt16 = UInt16.Parse(txtChannelNumber.Text)
            Dim mastResult As UShort()

            mastResult = master.ReadInputRegisters(slaveId ,startAddress,numberOfPoints)
            For i As Integer = 0 To ( numberOfPoints - 1)
                ' Column 1 is "Value"; widening to Int32 keeps register values 0-65535
                ' non-negative.
                points.Rows.Item(i).Item(1) = Convert.ToInt32(mastResult(i))
            Next
         Catch ex As Exception
            ' Any parse, network or indexing failure stops polling and resets the buttons before
            ' the message appears.
            btDisconnect_Click(sender, e)
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btConnect.Click

        Dim port As Integer = Convert.ToInt32(txtPort.Text)
        Dim ipAddress As String = txtIP.Text

        ' The TcpClient constructor connects immediately.
        masterTcpClient = New TcpClient(ipAddress, port)
        master = ModbusIpMaster.CreateIp(masterTcpClient)

        txtChannelNumber.Enabled = False
        btConnect.Enabled = False
        btDisconnect.Enabled = True
        timerScan.Enabled = True
        Dim totalChannels As UInt16 = UInt16.Parse(txtChannelNumber.Text)
        For i As Integer = 0 To (totalChannels - 1)
            points.Rows.Add( i, 0)
        Next

    End Sub

    Private Sub btDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btDisconnect.Click
        masterTcpClient.Close()
        btConnect.Enabled = True
        btDisconnect.Enabled = False
        timerScan.Enabled = False
        txtChannelNumber.Enabled = True
        ' The rows are cleared so the next connect rebuilds them for a possibly different channel
        ' count.
        points.Rows.Clear()
    End Sub
End Class
