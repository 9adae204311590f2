Public Class HoldingRegisterTests
    <Fact>
    Sub WritesTheFloatAndReadsTenRegistersBack()
        Using standIn As New DeviceStandIn("--tcp 502 --holding 20:0,0," & Device.Registers(1.5F, -2.25F, 1000.125F, 0.5F))
            Dim output As String = Device.Run("App.exe")
            Assert.Contains(Device.Lines("AO", 223.456F, 1.5F, -2.25F, 1000.125F, 0.5F) & "Press enter to exit....", output)
        End Using
    End Sub

    <Fact>
    Sub PrintsTheDevicesRefusalOfTheReadAndEnds()
        Using standIn As New DeviceStandIn("--tcp 502 --holding 20:0,0,0,0")
            Dim output As String = Device.Run("App.exe")
            Assert.Contains("function code 3, exception code 2." & Environment.NewLine & "Press enter to exit....", output)
        End Using
    End Sub
End Class
