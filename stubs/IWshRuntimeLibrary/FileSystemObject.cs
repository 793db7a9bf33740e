// Stand-in for the Windows Script Host's Scripting.FileSystemObject (IWshRuntimeLibrary), which
// needs COM. Drives lists this machine's mounted file systems, the root file system first.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace IWshRuntimeLibrary
{
    [ProgId("Scripting.FileSystemObject")]
    public class FileSystemObject
    {
        public Drive[] Drives
        {
            get
            {
                var drives = new List<Drive>();
                // mountinfo: id parent major:minor root mountpoint ...
                foreach (string line in File.ReadAllLines("/proc/self/mountinfo"))
                {
                    string[] f = line.Split(' ');
                    string[] dev = f[2].Split(':');
                    var drive = new Drive(f[4].Replace("\\040", " "), int.Parse(dev[0]), int.Parse(dev[1]));
                    if (drive.Path == "/") drives.Insert(0, drive); else drives.Add(drive);
                }
                return drives.ToArray();
            }
        }
    }

    public class Drive
    {
        internal Drive(string path, int major, int minor)
        {
            Path = path;
            // The volume's own identity: its device number, as the kernel packs it.
            SerialNumber = (major << 20) | minor;
        }

        public string Path { get; }
        public int SerialNumber { get; }
    }
}
