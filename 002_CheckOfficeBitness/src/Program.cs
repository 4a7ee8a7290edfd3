using Microsoft.Win32;
using System;
using System.Diagnostics;
using System.IO;

namespace CheckOfficeBitness
{
    class Program
    {
        static void Main(string[] args)
        {
            Process myprocess = new Process();
            ProcessStartInfo myprocessstartinfo = new ProcessStartInfo("WINWORD.EXE");
            myprocessstartinfo.CreateNoWindow = true;
            myprocess.StartInfo = myprocessstartinfo;
            myprocess.Start();

            string temp = Environment.GetEnvironmentVariable("TEMP");
            string path = Path.Combine(temp, @"OfficeBitness_EditBox.txt");
            FileStream fileStream;
            StreamWriter streamWriter;
            if (File.Exists(path))
            {
                File.Delete(path);
            }
            fileStream = new FileStream(path, FileMode.Create, FileAccess.Write, FileShare.ReadWrite);
            streamWriter = new StreamWriter(fileStream);
            Process[] Processes = Process.GetProcesses();
            for (int index = 0; index < Processes.Length; ++index)
            {
                Process process = Processes[index];
                if (process.ProcessName.ToUpper().Contains("WINWORD"))
                {
                    if (Program.IsWin32(process))
                    {
                        if (File.Exists(path))
                        {
                            streamWriter.Close();
                            streamWriter = null;
                            fileStream.Close();
                            fileStream = null;
                            File.Delete(path);
                        }
                    }
                    else
                    {
                        streamWriter.Write("x64");
                        streamWriter.Flush();
                        streamWriter.Close();
                    }
                }
            }

            myprocess.Kill();

        }

        private static bool IsWin32(Process process)
        {
            if (Environment.OSVersion.Version.Major > 5 || (Environment.OSVersion.Version.Major == 5 && Environment.OSVersion.Version.Minor >= 1))
            {

                IntPtr processHandle;
                try
                {
                    processHandle = Process.GetProcessById(process.Id).Handle;
                }
                catch
                {
                    return false;
                }

                bool wow64Process;
                return NativeMethods.IsWow64Process(processHandle, out wow64Process) && wow64Process;
            }

            return false;
        }

        private static bool Write(object Value)
        {
            try
            {
                Console.WriteLine("1");
                RegistryKey registryKey = Registry.LocalMachine.OpenSubKey("Software", true);
                Console.WriteLine("2");
                registryKey.CreateSubKey("EditBoxSetup");
                registryKey = registryKey.OpenSubKey("EditBoxSetup", true);
                Console.WriteLine("3");
                registryKey.SetValue("WordBitness", Value);
                Console.WriteLine("4");
                return true;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                return false;
            }
        }
    }
}
