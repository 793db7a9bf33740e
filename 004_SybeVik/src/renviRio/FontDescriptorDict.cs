/*
 * Builds the text of a PDF FontDescriptor object from metrics measured into a FontStats and hands
 * it out as bytes. CreateFontDescriptorDict must run before GetFontDescriptorDict, which passes
 * the stored text to the base class's GetUTF8Bytes.
 */
using System;

namespace SybeVik.renviRio
{                                      
    public class FontDescriptorDict : PdfObject
    {
        private string FontDescDict;
        

        public void CreateFontDescriptorDict(string BaseFont, int FontStreamObj,FontStats fStats)
        {
            // Ascent, Descent, AvgWidth and MaxWidth come from the parsed font, while Flags,
            // CapHeight, weight, XHeight, StemV and FontBBox are fixed. /FontFile2 points at
            // object FontStreamObj.
            FontDescDict = string.Format("{0} 0 obj<</Type/FontDescriptor/FontName /{1}/" +
                                         "Flags 32/ItalicAngle 0/Ascent " + Convert.ToString(fStats.Ascent) + "/Descent " +
                                         Convert.ToString(fStats.Descent) + "/CapHeight 800/AvgWidth " +
                                         Convert.ToString(fStats.avgwidth) + "/MaxWidth " +
                                         System.Convert.ToString(fStats.maxwidth) + "/FontWeight " +
                                         "400/XHeight 250/StemV 46/FontBBox " + "[ -93 -292 1187 800] /FontFile2 {2} 0 R>>\r\nendobj\r\n",
                                        objectNum, BaseFont,FontStreamObj);
        }
        public byte[] GetFontDescriptorDict(long filePos, ref int size)
        {
            return GetUTF8Bytes(FontDescDict, filePos, ref size);
        }

    }
}
