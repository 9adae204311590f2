' Stand-in for the outside Modbus master library (Modbus.Device), written from its callers in these
' samples: only the members they call. It speaks real Modbus: TCP frames with the MBAP header and
' RTU frames with the CRC-16, for function codes 3, 4 and 6.
Namespace Modbus.Device

    ''' <summary>The link a master talks over: a TCP stream or a serial port's stream.</summary>
    Public Class ModbusTransport
        Friend ReadOnly Stream As Stream

        Friend Sub New(stream As Stream)
            Me.Stream = stream
        End Sub

        ''' <summary>Milliseconds a read of the device's answer may wait.</summary>
        Public Property ReadTimeout As Integer
            Get
                Return Stream.ReadTimeout
            End Get
            Set(value As Integer)
                Stream.ReadTimeout = value
            End Set
        End Property

        Friend Function Read(count As Integer) As Byte()
            Dim buffer(count - 1) As Byte
            Dim done As Integer = 0
            While done < count
                Dim n As Integer = Stream.Read(buffer, done, count - done)
                If n = 0 Then Throw New EndOfStreamException("The device closed the connection.")
                done += n
            End While
            Return buffer
        End Function
    End Class

    Public MustInherit Class ModbusMaster
        Public ReadOnly Property Transport As ModbusTransport

        Protected Sub New(transport As ModbusTransport)
            Me.Transport = transport
        End Sub

        ''' <summary>Sends one request PDU to the slave and returns the PDU of its answer.</summary>
        Protected MustOverride Function Exchange(slaveAddress As Byte, pdu As Byte()) As Byte()

        Public Function ReadHoldingRegisters(slaveAddress As Byte, startAddress As UShort, numberOfPoints As UShort) As UShort()
            Return ReadRegisters(3, slaveAddress, startAddress, numberOfPoints)
        End Function

        Public Function ReadInputRegisters(slaveAddress As Byte, startAddress As UShort, numberOfPoints As UShort) As UShort()
            Return ReadRegisters(4, slaveAddress, startAddress, numberOfPoints)
        End Function

        Public Sub WriteSingleRegister(slaveAddress As Byte, registerAddress As UShort, value As UShort)
            Dim answer As Byte() = Request(6, slaveAddress, registerAddress, value)
            If answer.Length <> 5 OrElse Word(answer, 1) <> registerAddress OrElse Word(answer, 3) <> value Then
                Throw New IOException("The device's answer does not echo the register written.")
            End If
        End Sub

        ''' <summary>
        ''' Unlike NModbus, which rejects a register count outside 1 to 125 before sending, this
        ''' stub sends any count and only checks the length of the answer.
        ''' </summary>
        Private Function ReadRegisters(functionCode As Byte, slaveAddress As Byte, startAddress As UShort, numberOfPoints As UShort) As UShort()
            Dim answer As Byte() = Request(functionCode, slaveAddress, startAddress, numberOfPoints)
            If answer.Length <> 2 + 2 * numberOfPoints OrElse answer(1) <> 2 * numberOfPoints Then
                Throw New IOException(String.Format("The device answered {0} bytes for {1} registers.", answer.Length - 2, numberOfPoints))
            End If
            Dim registers(numberOfPoints - 1) As UShort
            For i As Integer = 0 To numberOfPoints - 1
                registers(i) = CUShort(Word(answer, 2 + 2 * i))
            Next
            Return registers
        End Function

        ''' <summary>
        ''' Each request is sent once here, so an IOException or a timeout reaches the caller at
        ''' once; NModbus's transport retries such failures a set number of times first.
        ''' </summary>
        Private Function Request(functionCode As Byte, slaveAddress As Byte, first As UShort, second As UShort) As Byte()
            Dim answer As Byte() = Exchange(slaveAddress, New Byte() {functionCode, CByte(first >> 8), CByte(first And &HFF), CByte(second >> 8), CByte(second And &HFF)})
            If answer.Length = 2 AndAlso answer(0) = (functionCode Or &H80) Then
                ' In this stub an exception response raises an IOException, whereas NModbus throws
                ' its SlaveException, which carries the function and exception codes.
                Throw New IOException(String.Format("Modbus exception response: function code {0}, exception code {1}.", functionCode, answer(1)))
            End If
            If answer(0) <> functionCode Then Throw New IOException(String.Format("The device answered function code {0} to function code {1}.", answer(0), functionCode))
            Return answer
        End Function

        ''' <summary>The big-endian 16-bit word at the index, as Modbus sends addresses, counts and registers.</summary>
        Protected Shared Function Word(bytes As Byte(), index As Integer) As Integer
            Return CInt(bytes(index)) << 8 Or bytes(index + 1)
        End Function
    End Class

    ''' <summary>A master over Modbus TCP: each request goes behind an MBAP header.</summary>
    Public Class ModbusIpMaster
        Inherits ModbusMaster

        Private transactionId As UShort

        Private Sub New(client As TcpClient)
            MyBase.New(New ModbusTransport(client.GetStream()))
        End Sub

        Public Shared Function CreateIp(client As TcpClient) As ModbusIpMaster
            Return New ModbusIpMaster(client)
        End Function

        Protected Overrides Function Exchange(slaveAddress As Byte, pdu As Byte()) As Byte()
            transactionId = CUShort((transactionId + 1) And &HFFFF)
            Dim frame(6 + pdu.Length) As Byte
            frame(0) = CByte(transactionId >> 8)
            frame(1) = CByte(transactionId And &HFF)
            frame(4) = CByte((pdu.Length + 1) >> 8)
            frame(5) = CByte((pdu.Length + 1) And &HFF)
            frame(6) = slaveAddress
            pdu.CopyTo(frame, 7)
            Transport.Stream.Write(frame, 0, frame.Length)

            Dim header As Byte() = Transport.Read(7)
            Dim length As Integer = Word(header, 4)
            If header(0) <> frame(0) OrElse header(1) <> frame(1) OrElse header(2) <> 0 OrElse header(3) <> 0 OrElse header(6) <> slaveAddress OrElse length < 2 Then
                Throw New IOException("The MBAP header of the answer does not match the request.")
            End If
            Return Transport.Read(length - 1)
        End Function
    End Class

    ''' <summary>A master over Modbus RTU: each request carries the slave address and a CRC-16.</summary>
    Public Class ModbusSerialMaster
        Inherits ModbusMaster

        Private Sub New(port As SerialPort)
            MyBase.New(New ModbusTransport(port.BaseStream))
        End Sub

        Public Shared Function CreateRtu(port As SerialPort) As ModbusSerialMaster
            Return New ModbusSerialMaster(port)
        End Function

        Protected Overrides Function Exchange(slaveAddress As Byte, pdu As Byte()) As Byte()
            Dim frame(pdu.Length + 2) As Byte
            frame(0) = slaveAddress
            pdu.CopyTo(frame, 1)
            Dim crc As Integer = Checksum(frame, pdu.Length + 1)
            frame(pdu.Length + 1) = CByte(crc And &HFF)
            frame(pdu.Length + 2) = CByte(crc >> 8)
            Transport.Stream.Write(frame, 0, frame.Length)

            ' slave address, function code, then an exception code, a byte count or the echoed address
            Dim head As Byte() = Transport.Read(3)
            Dim rest As Integer = If((head(1) And &H80) <> 0, 0, If(head(1) = 6, 3, CInt(head(2))))
            Dim answer As Byte() = head.Concat(Transport.Read(rest + 2)).ToArray()
            Dim last As Integer = answer.Length - 1
            If answer(0) <> slaveAddress OrElse Checksum(answer, last - 1) <> (CInt(answer(last)) << 8 Or answer(last - 1)) Then
                Throw New IOException("The RTU answer fails its slave address or CRC-16 check.")
            End If
            Return answer.Skip(1).Take(last - 2).ToArray()
        End Function

        ''' <summary>The Modbus CRC-16 (polynomial 0xA001, start 0xFFFF) of the first count bytes.</summary>
        Private Shared Function Checksum(frame As Byte(), count As Integer) As Integer
            Dim crc As Integer = &HFFFF
            For i As Integer = 0 To count - 1
                crc = crc Xor frame(i)
                For bit As Integer = 1 To 8
                    crc = If((crc And 1) <> 0, (crc >> 1) Xor &HA001, crc >> 1)
                Next
            Next
            Return crc
        End Function
    End Class
End Namespace
