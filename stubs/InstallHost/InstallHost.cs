// Stand-in for the host that runs an Installer class's custom actions: Windows Installer, or .NET's
// installutil.exe. Mono's installutil.exe gives the installer no Context and passes it no
// parameters, and Mono's Installer.Install does not raise the install events, so this host does it:
//   mono InstallHost.exe [/u] [/name=value ...] assembly
// Each [RunInstaller(true)] Installer in the assembly gets a Context holding the parameters, then
// is installed (and rolled back when that fails) or, with /u, uninstalled.
using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.Reflection;

static class InstallHost
{
    static int Main(string[] args)
    {
        bool uninstall = false;
        string assemblyPath = null;
        var context = new InstallContext();
        foreach (string arg in args)
        {
            int equals = arg.IndexOf('=');
            if (arg == "/u" || arg == "/uninstall") uninstall = true;
            else if (arg.StartsWith("/") && equals > 0) context.Parameters[arg.Substring(1, equals - 1)] = arg.Substring(equals + 1);
            else assemblyPath = arg;
        }
        if (assemblyPath == null)
        {
            Console.Error.WriteLine("usage: InstallHost.exe [/u] [/name=value ...] assembly");
            return 2;
        }
        int result = 0;
        foreach (Type type in Assembly.LoadFrom(assemblyPath).GetTypes())
        {
            var runInstaller = (RunInstallerAttribute)Attribute.GetCustomAttribute(type, typeof(RunInstallerAttribute));
            if (!type.IsSubclassOf(typeof(Installer)) || runInstaller == null || !runInstaller.RunInstaller) continue;
            var installer = (Installer)Activator.CreateInstance(type);
            installer.Context = context;
            var state = new Hashtable();
            try
            {
                if (uninstall)
                {
                    Run(installer, state, "OnBeforeUninstall", "Uninstall", "OnAfterUninstall");
                    continue;
                }
                try
                {
                    Run(installer, state, "OnBeforeInstall", "Install", "OnAfterInstall");
                }
                catch (Exception e)
                {
                    Console.Error.WriteLine("Install failed, rolling back: " + e.Message);
                    result = 1;
                    Run(installer, state, "OnBeforeRollback", "Rollback", "OnAfterRollback");
                    continue;
                }
                Run(installer, state, "OnCommitting", "Commit", "OnCommitted");
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e.Message);
                result = 1;
            }
        }
        return result;
    }

    // Calls each step (a virtual method of Installer taking the saved state) on the installer.
    static void Run(Installer installer, IDictionary state, params string[] steps)
    {
        foreach (string step in steps)
        {
            MethodInfo method = typeof(Installer).GetMethod(step, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new[] { typeof(IDictionary) }, null);
            try
            {
                method.Invoke(installer, new object[] { state });
            }
            catch (TargetInvocationException e)
            {
                throw e.InnerException;
            }
        }
    }
}
