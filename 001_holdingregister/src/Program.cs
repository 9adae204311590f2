/*
 * Opens a Modbus RTU serial link, writes one float to holding registers 24 and 25, then reads
 * registers 20 to 29 and prints them as five floats. The float's raw bytes are split into two
 * 16-bit words, each sent with its own single-register write. Exceptions from the read are printed
 * instead of ending the program.
 */
using System;
using System.IO.Ports;
using Modbus.Device;

namespace holding_register
{
    class Program
    {
        static void Main(string[] args)
        {
            // Setup serial port for Modbus RTU
            SerialPort serialPort = new SerialPort();
            // configure serial port
            serialPort.PortName = "COM1";
            serialPort.BaudRate = 115200;
            serialPort.Parity = Parity.None;
            serialPort.StopBits = StopBits.One;
            serialPort.DataBits = 8;

            serialPort.Open();

            // Create Modbus master
            ModbusSerialMaster modbusMaster = ModbusSerialMaster.CreateRtu(serialPort);

            // 1. Write float with WriteSingleRegister
            byte slaveId = 1;
            ushort writeStartAddress = 24;
            ushort[] valToWrite = new ushort[2];
            float[] floatVToWrite = { 123.456f };

            // Copies the float's 4 bytes into two ushorts in machine byte order, so valToWrite[0]
            // goes to register 24.
            Buffer.BlockCopy(floatVToWrite, 0, valToWrite, 0, 4);

            for (ushort i = 0; i < 2; i++)
            {
                modbusMaster.WriteSingleRegister(slaveId, (ushort)(writeStartAddress + i), valToWrite[i]);
            }

            // 2. Read floats 20..29
            ushort readStartAddress = 20;
            ushort numRegisters = 10;

            // Timeout in milliseconds, set after the writes, so it governs the read.
            modbusMaster.Transport.ReadTimeout = 300;

            try
            {
                ushort[] registers = modbusMaster.ReadHoldingRegisters(slaveId, readStartAddress, numRegisters);
                // Ten registers give 10 / 2 = 5 floats, paired in the same word order the write
                // used.
                float[] floatVReadBack = new float[registers.Length / 2];
                Buffer.BlockCopy(registers, 0, floatVReadBack, 0, registers.Length * 2);

                for (int i = 0; i < floatVReadBack.Length; i++)
                {
                    Console.WriteLine($"AO[{i}] = {floatVReadBack[i]}");
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            serialPort.Close();

            Console.WriteLine("Press enter to exit....");
            Console.ReadLine();
        }
    }
}
