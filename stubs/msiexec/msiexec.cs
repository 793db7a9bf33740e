// Stand-in for Windows Installer (msiexec.exe). "/uninstall {product code}" looks up the product's
// install folder under its Uninstall key, runs the installed Installer.exe's uninstall custom
// actions through InstallHost.exe (which lies beside this file), then removes the installed files
// and the product's key. /quiet is accepted; nothing here shows a window.
using System;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;

static class Msiexec
{
    const int ErrorUnknownProduct = 1605;
    const int ErrorInvalidCommandLine = 1639;

    static int Main(string[] args)
    {
        int index = Array.IndexOf(args, "/uninstall");
        if (index < 0 || index + 1 >= args.Length) return ErrorInvalidCommandLine;
        string keyName = @"Software\Microsoft\Windows\CurrentVersion\Uninstall\" + args[index + 1];
        string location;
        using (RegistryKey key = Registry.LocalMachine.OpenSubKey(keyName))
        {
            if (key == null) return ErrorUnknownProduct;
            location = (string)key.GetValue("InstallLocation");
        }

        int result;
        string host = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InstallHost.exe");
        using (Process uninstall = Process.Start(host, "/u \"" + Path.Combine(location, "Installer.exe") + "\""))
        {
            uninstall.WaitForExit();
            result = uninstall.ExitCode;
        }
        if (Directory.Exists(location)) Directory.Delete(location, true);
        Registry.LocalMachine.DeleteSubKeyTree(keyName);
        return result;
    }
}
