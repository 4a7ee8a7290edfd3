/*
 * Finds an editor preferences exclude.txt under a Program Files folder and grants the Everyone
 * group full control over it. The x86 Program Files folder is tried first, then the native one;
 * the file's ACL is then read, extended and written back.
 */
using System;
using System.IO;
using System.Security.AccessControl;
using System.ComponentModel;
using System.Windows.Forms;
using System.Security;

namespace SetPermissionToExcludeFile
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            // This variable is set only on 64-bit Windows; null or empty falls back to the
            // ProgramFiles folder.
            string programDir = System.Environment.GetEnvironmentVariable("PROGRAMFILES(X86)");
            string programFilesDir = "";
            string excludeFilePath = "";
            if (String.IsNullOrEmpty(programDir))
            {
                programFilesDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles);
                excludeFilePath = programFilesDir + @"\Contoso Labs\Editor\Editor Preferences\exclude.txt";
            }
            else
            {
                programFilesDir = programDir;
                excludeFilePath = programFilesDir + @"\Contoso Labs\Editor\Editor Preferences\exclude.txt";
                if (!File.Exists(excludeFilePath))
                {
                    programFilesDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles);
                    // Keeps the path up to its last backslash and appends Program Files, e.g.
                    // C:\Program Files (x86) becomes C:\Program Files.
                    programFilesDir = programFilesDir.Substring(0, programFilesDir.LastIndexOf(@"\") + 1) + "Program Files";

                    excludeFilePath = programFilesDir + @"\Contoso Labs\Editor\Editor Preferences\exclude.txt";
                }
            }

            // If neither candidate exists, nothing is changed.
            if (File.Exists(excludeFilePath))
            {
                FileSecurity security = File.GetAccessControl(excludeFilePath);

                FileSystemAccessRule accessToAny = new FileSystemAccessRule(@"Everyone", FileSystemRights.FullControl, AccessControlType.Allow);

                security.AddAccessRule(accessToAny);

                // The added rule takes effect only once written back here.
                File.SetAccessControl(excludeFilePath, security);
            }
        }
    }
}
