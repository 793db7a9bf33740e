// Stand-in for the product's setup bootstrapper (setup.exe) and its package ("WSIA Setup.msi"). It
// does for this product what the package does: it places the program in the install folder,
// registers the product under its product code with that folder, and runs Installer.exe's custom
// actions (Installer1) through InstallHost.exe with the parameters the package passes. The program
// and its libraries are the launcher's new.tmp, new2.tmp and new3.tmp; Installer.exe, its
// IWshRuntimeLibrary.dll and InstallHost.exe lie beside this file too.
using System;
using System.Diagnostics;
using System.IO;
using Microsoft.VisualBasic.FileIO;
using Microsoft.Win32;

static class Setup
{
    const string UninstallKey = @"Software\Microsoft\Windows\CurrentVersion\Uninstall\{B489E3A6-B50A-445A-9D13-66A8D262E7BA}";

    static int Main()
    {
        string source = AppDomain.CurrentDomain.BaseDirectory;
        string separator = Path.DirectorySeparatorChar.ToString();
        string target = Path.Combine(SpecialDirectories.ProgramFiles, "Tortetro", "Windows Search index analyzer") + separator;
        string appData = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Tortetro", "WSIA");

        Directory.CreateDirectory(target);
        File.Copy(source + "new.tmp", target + "WSIA.exe", true);
        File.Copy(source + "new2.tmp", target + "IxsaLin.dll", true);
        File.Copy(source + "new3.tmp", target + "SybeVik.dll", true);
        File.Copy(source + "Installer.exe", target + "Installer.exe", true);
        File.Copy(source + "IWshRuntimeLibrary.dll", target + "IWshRuntimeLibrary.dll", true);
        using (RegistryKey key = Registry.LocalMachine.CreateSubKey(UninstallKey))
        {
            key.SetValue("InstallLocation", target);
        }

        string arguments = string.Format("/dts=1 /blob=1 \"/targ={0}\" \"/sourc={1}\" \"/appd={2}\" \"{0}Installer.exe\"", target, source, appData);
        using (Process host = Process.Start(source + "InstallHost.exe", arguments))
        {
            host.WaitForExit();
            return host.ExitCode;
        }
    }
}
