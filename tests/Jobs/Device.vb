<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Runs the programs as the README does, and the floats they print.</summary>
Module Device
    Friend ReadOnly Root As String = FindRoot(AppDomain.CurrentDomain.BaseDirectory)

    Private Function FindRoot(folder As String) As String
        While Not IO.File.Exists(IO.Path.Combine(folder, "stubs", "device", "device.js"))
            folder = IO.Path.GetDirectoryName(folder.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Return folder
    End Function

    ''' <summary>Runs a console program under mono with 127.0.0.1 as its address, answers its Enter and returns what it printed.</summary>
    Function Run(exe As String) As String
        Dim info As New ProcessStartInfo("mono", exe & " 127.0.0.1") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False,
            .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using program As Process = Process.Start(info)
            program.StandardInput.WriteLine()
            Dim output As String = program.StandardOutput.ReadToEnd()
            Assert.True(program.WaitForExit(10000))
            Return output
        End Using
    End Function

    ''' <summary>The registers that hold the floats, low word first as the programs' block copy has it.</summary>
    Function Registers(ParamArray floats As Single()) As String
        Dim words(floats.Length * 2 - 1) As UShort
        Buffer.BlockCopy(floats, 0, words, 0, floats.Length * 4)
        Return String.Join(",", words)
    End Function

    ''' <summary>The lines a program prints for the floats, named AO or AI.</summary>
    Function Lines(name As String, ParamArray floats As Single()) As String
        Return String.Join("", floats.Select(Function(f, i) String.Format("{0}[{1}] = {2}", name, i, f) & Environment.NewLine))
    End Function
End Module

''' <summary>The device stand-in, started with the given arguments and stopped on Dispose.</summary>
Class DeviceStandIn
    Implements IDisposable
    Private ReadOnly node As Process

    Sub New(arguments As String)
        node = Process.Start(New ProcessStartInfo("node", "stubs/device/device.js " & arguments) With {
            .WorkingDirectory = Device.Root, .UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.StartsWith("device stand-in ready", node.StandardOutput.ReadLine())
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        node.Kill()
        node.WaitForExit()
        node.Dispose()
    End Sub
End Class
