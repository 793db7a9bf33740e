// Stand-in for the installed main program (WSIA.exe), which this repository does not hold. When it
// starts it keeps what the launcher and Installer1 read from the program under
// HKEY_CURRENT_USER\Software\Tortetro\WSIA: its data folder Tortetro/WSIA under the user's
// application data, made here, as AppData (ending with a separator), and its own build number as
// Build. Then it reports that it started, and from where.
using System;
using System.IO;
using System.Reflection;
using Microsoft.Win32;

static class WSIA
{
    static void Main()
    {
        string appData = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Tortetro", "WSIA") + Path.DirectorySeparatorChar;
        Directory.CreateDirectory(appData);
        using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\Tortetro\WSIA"))
        {
            key.SetValue("AppData", appData);
            key.SetValue("Build", Assembly.GetExecutingAssembly().GetName().Version.Build);
        }
        Console.WriteLine("WSIA.exe started from " + AppDomain.CurrentDomain.BaseDirectory);
    }
}
