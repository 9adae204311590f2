using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Xunit;

public class HoldingRegisterRtuTests
{
    static Process Start(string program, string arguments, string folder) =>
        Process.Start(new ProcessStartInfo(program, arguments)
        {
            WorkingDirectory = folder, UseShellExecute = false,
            RedirectStandardInput = true, RedirectStandardOutput = true
        })!;

    [Fact]
    public void WritesTheFloatTo24AndReadsItBackAsAO2()
    {
        string root = AppContext.BaseDirectory;
        while (!File.Exists(Path.Combine(root, "stubs", "device", "device.js"))) root = Path.GetDirectoryName(root.TrimEnd('/'))!;
        string folder = Directory.CreateTempSubdirectory().FullName;
        float[] others = { 1.5f, -2.25f, 1000.125f, 0.5f };
        ushort[] registers = new ushort[10];
        // Bytes 0–7 fill registers 0–3; the next copy writes floats 3–4 into registers 6–9 (byte
        // offset 12), leaving 4–5, address 24, zero.
        Buffer.BlockCopy(others, 0, registers, 0, 8);
        Buffer.BlockCopy(others, 8, registers, 12, 8);

        // COM1 in the program's working folder is one end of the line, the device stand-in serves the other.
        using Process socat = Start("socat", "pty,link=COM1,raw,echo=0 pty,link=device,raw,echo=0", folder);
        try
        {
            while (!File.Exists(Path.Combine(folder, "device"))) System.Threading.Thread.Sleep(50);
            using Process device = Start("node", $"{root}/stubs/device/device.js --rtu device --holding 20:{string.Join(",", registers)}", folder);
            try
            {
                Assert.StartsWith("device stand-in ready", device.StandardOutput.ReadLine());
                using Process program = Start("dotnet", Path.Combine(AppContext.BaseDirectory, "HoldingRegisterRtu.dll"), folder);
                // Answers the program's enter prompt so it exits and ReadToEnd returns.
                program.StandardInput.WriteLine();
                string output = program.StandardOutput.ReadToEnd();
                Assert.True(program.WaitForExit(10000));
                // 123.456 sits third, at address 24, between the seeded floats.
                float[] expected = { others[0], others[1], 123.456f, others[2], others[3] };
                Assert.Contains(string.Concat(expected.Select((f, i) => $"AO[{i}] = {f}{Environment.NewLine}")) + "Press enter to exit....", output);
            }
            finally { device.Kill(); }
        }
        finally
        {
            socat.Kill();
            Directory.Delete(folder, true);
        }
    }
}
