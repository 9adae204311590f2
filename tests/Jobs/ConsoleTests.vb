Public Class ConsoleTests
    <Fact>
    Sub HoldingRegistersWritesTheFloatAndReadsTenRegistersBack()
        Using standIn As New DeviceStandIn("--tcp 502 --holding 20:0,0," & Device.Registers(1.5F, -2.25F, 1000.125F, 0.5F))
            Dim output As String = Device.Run("App.exe")
            ' Registers 20 and 21 start at zero, so the leading 223.456 can only come from the
            ' program's own write before its read.
            Assert.Contains(Device.Lines("AO", 223.456F, 1.5F, -2.25F, 1000.125F, 0.5F) & "Press enter to exit....", output)
        End Using
    End Sub

    <Fact>
    Sub InputRegistersPrintsTheFiveFloatsFrom480()
        Using standIn As New DeviceStandIn("--tcp 502 --input 480:" & Device.Registers(3.25F, -7.5F, 42.0F, 0.125F, 123.456F))
            Dim output As String = Device.Run("InputRegisterConsole.exe")
            Assert.Contains(Device.Lines("AI", 3.25F, -7.5F, 42.0F, 0.125F, 123.456F) & "Press enter to exit....", output)
        End Using
    End Sub

    ' The device holds too few registers for the read: App.exe's writes to 20 and 21 pass, then the read is refused.
    <Theory>
    <InlineData("App.exe", "--holding 20:0,0,0,0", 3)>
    <InlineData("InputRegisterConsole.exe", "--input 0:1,2", 4)>
    Sub PrintsTheDevicesRefusalOfTheReadAndEnds(exe As String, registers As String, functionCode As Integer)
        Using standIn As New DeviceStandIn("--tcp 502 " & registers)
            Dim output As String = Device.Run(exe)
            ' Modbus exception code 2 is an illegal data address, and the exit prompt must follow
            ' the message right away.
            Assert.Contains(String.Format("function code {0}, exception code 2.", functionCode) & Environment.NewLine & "Press enter to exit....", output)
        End Using
    End Sub
End Class
