namespace SybeVik.renviRio
{
    /// <summary>
    /// A TrueType font's metrics in PDF glyph space (1000 units to the em), as FontFile reads them.
    /// Widths holds the advance width of character codes 0 to 255.
    /// </summary>
    public class FontStats
    {
        public int Ascent;
        public int Descent;
        public uint avgwidth;
        public ushort maxwidth;
        public int[] Widths;
    }
}
