using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace SetPermissionToExcludeFile.Tests
{
    public class ProgramTests
    {
        private readonly string programFiles = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;

        /// <summary>Runs the program with Program Files (x86) here; returns its exit code and error output.</summary>
        private (int, string) Run()
        {
            var start = new ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SetPermissionToExcludeFile.exe"))
            {
                UseShellExecute = false,
                RedirectStandardError = true,
                WorkingDirectory = programFiles,
            };
            start.EnvironmentVariables["PROGRAMFILES(X86)"] = programFiles;
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process program = Process.Start(start))
            {
                string error = program.StandardError.ReadToEnd();
                Assert.True(program.WaitForExit(60000));
                return (program.ExitCode, error);
            }
        }

        [Fact]
        public void ReachesTheAccessControlStepForEditorsExcludeFile()
        {
            string preferences = Directory.CreateDirectory(Path.Combine(programFiles, "Contoso Labs/Editor/Editor Preferences")).FullName;
            File.WriteAllText(Path.Combine(preferences, "exclude.txt"), "");

            (int exitCode, string error) = Run();

            Assert.NotEqual(0, exitCode);
            Assert.Contains("PlatformNotSupportedException", error);
            Assert.Contains("File.GetAccessControl", error);
        }

        [Fact]
        public void EndsWithoutTouchingAnythingWhenThereIsNoExcludeFile()
        {
            (int exitCode, string error) = Run();

            Assert.Equal(0, exitCode);
            Assert.Empty(error);
            Assert.Empty(Directory.GetFileSystemEntries(programFiles));
        }
    }
}
