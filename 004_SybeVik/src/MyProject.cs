namespace SybeVik.My
{
    /// <summary>
    /// The part of Visual Basic's My namespace that this library uses: the computer's screen.
    /// </summary>
    internal static class MyProject
    {
        private static readonly Microsoft.VisualBasic.Devices.Computer computer = new Microsoft.VisualBasic.Devices.Computer();

        internal static Microsoft.VisualBasic.Devices.Computer Computer
        {
            get { return computer; }
        }
    }
}
