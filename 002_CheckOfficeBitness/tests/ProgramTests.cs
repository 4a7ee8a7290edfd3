using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace CheckOfficeBitness.Tests
{
    public class ProgramTests
    {
        [Fact]
        public void WritesX64AndEndsTheWordItStarted()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            string temp = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            var start = new ProcessStartInfo("mono", Path.Combine(dir, "CheckOfficeBitness.exe")) { UseShellExecute = false };
            start.EnvironmentVariables["TEMP"] = temp;
            start.EnvironmentVariables["PATH"] = dir + ":" + Environment.GetEnvironmentVariable("PATH");
            start.EnvironmentVariables["LD_PRELOAD"] = Path.Combine(dir, "libkernel32.so");

            using (Process program = Process.Start(start))
            {
                Assert.True(program.WaitForExit(60000));
                Assert.Equal(0, program.ExitCode);
            }

            Assert.Equal("x64", File.ReadAllText(Path.Combine(temp, "OfficeBitness_EditBox.txt")));
            Assert.DoesNotContain(Process.GetProcesses(), process => process.ProcessName.Contains("WINWORD"));
        }
    }
}
