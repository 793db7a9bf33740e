namespace SybeVik.renviRio
{
    /// <summary>
    /// Turns a value read from a big-endian file (as TrueType stores its fields) into this
    /// machine's order.
    /// </summary>
    public static class Endian
    {
        public static ushort BigEndian(ushort value)
        {
            return System.BitConverter.IsLittleEndian ? (ushort)((value >> 8) | (value << 8)) : value;
        }

        public static short BigEndian(short value)
        {
            return (short)BigEndian((ushort)value);
        }

        public static uint BigEndian(uint value)
        {
            if (!System.BitConverter.IsLittleEndian) return value;
            return (value >> 24) | ((value >> 8) & 0xFF00) | ((value << 8) & 0xFF0000) | (value << 24);
        }
    }
}
