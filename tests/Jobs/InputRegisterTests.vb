Public Class InputRegisterTests
    <Fact>
    Sub ConsolePrintsTheFiveFloatsFrom480()
        Using standIn As New DeviceStandIn("--tcp 502 --input 480:" & Device.Registers(3.25F, -7.5F, 42.0F, 0.125F, 123.456F))
            Dim output As String = Device.Run("InputRegisterConsole.exe")
            Assert.Contains(Device.Lines("AI", 3.25F, -7.5F, 42.0F, 0.125F, 123.456F) & "Press enter to exit....", output)
        End Using
    End Sub

    <Fact>
    Sub ConsolePrintsTheDevicesRefusalAndEnds()
        Using standIn As New DeviceStandIn("--tcp 502 --input 0:1,2")
            Dim output As String = Device.Run("InputRegisterConsole.exe")
            Assert.Contains("function code 4, exception code 2." & Environment.NewLine & "Press enter to exit....", output)
        End Using
    End Sub

    <Fact>
    Sub WindowPollsTheChannelsIntoTheGridUntilDisconnect()
        Using standIn As New DeviceStandIn("--tcp 1502 --input 0:7,300,65535,12"), form As New Form1()
            form.Show()
            form.Controls("txtIP").Text = "127.0.0.1"
            form.Controls("txtPort").Text = "1502"
            form.Controls("txtChannelNumber").Text = "4"
            CType(form.Controls("btConnect"), Button).PerformClick()
            Dim points As DataTable = CType(CType(form.Controls("DataGrid1"), DataGrid).DataSource, DataTable)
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
