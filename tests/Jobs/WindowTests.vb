''' <summary>
''' Drives Form1 against the node device on TCP port 1502, which holds four input registers. The
''' test fills the address, port and channel count, clicks Connect, and then gives the form time to
''' fill its grid. Clicking Disconnect must then empty the table and enable Connect again.
''' </summary>
Public Class WindowTests
    <Fact>
    Sub PollsTheChannelsIntoTheGridUntilDisconnect()
        Using standIn As New DeviceStandIn("--tcp 1502 --input 0:7,300,65535,12"), form As New Form1()
            form.Show()
            form.Controls("txtIP").Text = "127.0.0.1"
            form.Controls("txtPort").Text = "1502"
            form.Controls("txtChannelNumber").Text = "4"
            CType(form.Controls("btConnect"), Button).PerformClick()
            Dim points As DataTable = CType(CType(form.Controls("DataGrid1"), DataGrid).DataSource, DataTable)
            ' Pumping events keeps the form's message-driven work running, which a bare Sleep
            ' would block. 65535 is expected back as 65535, so the grid must show each register as
            ' unsigned.
            Dim until As Date = Date.Now.AddSeconds(2.5)
            While Date.Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Assert.Equal({7, 300, 65535, 12}, points.Rows.Cast(Of DataRow)().Select(Function(row) CInt(row("Value"))))
            CType(form.Controls("btDisconnect"), Button).PerformClick()
            Assert.Equal(0, points.Rows.Count)
            Assert.True(form.Controls("btConnect").Enabled)
        End Using
    End Sub
End Class
