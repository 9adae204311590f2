' Reads ten input registers from a Modbus TCP device, reinterprets them as five single-precision
' values and prints each one; the first command-line argument, if given, replaces the default
' host.
Imports System.Net.Sockets
Imports Modbus.Device

Module input_register
    Dim tcpClient As TcpClient
    Dim master As ModbusIpMaster
    Sub main(args As String())
        Dim host As String = "192.168.100.210"
        If args.Length > 0 Then host = args(0)
        Dim port As Integer = 502
        Dim slaveId As Byte = 1
        Dim startAddress As UShort = 480
        Dim numInputs As UShort = 10

        tcpClient = New TcpClient(host, port)
        master = ModbusIpMaster.CreateIp(tcpClient)
        ' Timeout is in milliseconds; a slow reply throws, and the catch below prints its message.
        master.Transport.ReadTimeout = 1000

        Try
            Dim responseData = master.ReadInputRegisters(slaveId, startAddress, numInputs)
            ' Upper bound 4 gives five Singles, 20 bytes in all, matching ten 2-byte registers.
            Dim aiFloat(4) As Single
            ' The byte count is registers times two (10 x 2 = 20). Bytes copy in machine order, so
            ' registers 0 and 1 together form AI[0].
            Buffer.BlockCopy(responseData, 0, aiFloat, 0, responseData.Length * 2)

            For i As Integer = 0 To aiFloat.Length - 1
                Console.WriteLine($"AI[{i}] = {aiFloat(i)}")
            Next
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        tcpClient.Close()

        Console.WriteLine("Press enter to exit....")
        Console.ReadLine()
    End Sub
End Module
