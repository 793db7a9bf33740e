// Stand-in for the installed main program (WSIA.exe), which this repository does not hold. It only
// reports that it started, and from where.
using System;

static class WSIA
{
    static void Main()
    {
        Console.WriteLine("WSIA.exe started from " + AppDomain.CurrentDomain.BaseDirectory);
    }
}
