Imports System.Net.Sockets
Imports Modbus.Device

Namespace holding_register
Module holding_register
    Dim tcpClient As TcpClient
    Dim master As ModbusIpMaster

    Sub main(args As String())
        Dim ipAddress As String = "192.168.100.210"
        If args.Length > 0 Then ipAddress = args(0)
        Dim port As Integer = 502

        tcpClient = New TcpClient(ipAddress, port)
        master = ModbusIpMaster.CreateIp(tcpClient)

        ' slave id
        Dim SlaveID As Byte = 1

        ' holding registers address
        Dim registerAddress As UShort = 20

        ' write 2 registers (1 float)
        Dim dataToWrite(1) As UShort
        dataToWrite(0) = 0
        dataToWrite(1) = 0

        ' float to write
        Dim FValueToWrite As Single() = New Single(0) {223.456F}

        ' copy the float in the register buffer
        Buffer.BlockCopy(FValueToWrite, 0, dataToWrite, 0, 4)

        Dim i As UShort

        ' write one register at a time from the registers buffer
        For i = 0 To 1
            ' Buffer.BlockCopy keeps the machine's byte order, so on little-endian hardware
            ' register 20 gets the float's low word and register 21 its high word.
            master.WriteSingleRegister(SlaveID, registerAddress + i, dataToWrite(i))
        Next

        ' number of registers to read
        Dim numRegs As UShort = 10

        ' set the read timeout so that we will never wait for more than 1 sec
        master.Transport.ReadTimeout = 1000

        ' convert the value that we have read to a float value for printout
        Dim valueToRead() As UShort
        Dim FValueToRead() As Single

        Try
            valueToRead = master.ReadHoldingRegisters(SlaveID, registerAddress, numRegs)

            ' Five singles take 20 bytes, exactly what the 10 registers read hold. If numRegs
            ' exceeds 10, the block copy below overruns this array and throws, and the Catch
            ' prints that message.
            FValueToRead = New Single(4) {0, 0, 0, 0, 0}

            ' multiply by two because each UShort register takes two bytes
            Buffer.BlockCopy(valueToRead, 0, FValueToRead, 0, valueToRead.Length * 2)

            Dim j As Integer

            ' AO[0] reads back the two registers just written.
            For j = 0 To FValueToRead.Length - 1
                Console.WriteLine(String.Format("AO[{0}] = {1}", j, FValueToRead(j)))
            Next
        Catch e As Exception
            Console.WriteLine(e.Message)
        End Try
        tcpClient.Close()

        Console.WriteLine("Press enter to exit....")
        Console.ReadLine()
    End Sub
End Module
End Namespace
