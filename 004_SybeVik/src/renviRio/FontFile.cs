/*
 * Reads a TrueType file to collect the metrics a PDF font descriptor and width array need.
 * ParseFontFile finds the head, hhea, cmap and hmtx tables through FindTable and scales font units
 * to 1000 per em. It maps character codes 0–255 to glyphs through a format 0 or format 4 cmap
 * subtable and turns those glyphs' advance widths into Widths. Every method shares and moves the
 * one reader the constructor opens, and ParseFontFile closes it at the end, so only one parse per
 * instance can succeed.
 */
using System;

namespace SybeVik.renviRio
{
using System.IO;
using System.Text;


public class FontFile       
{
		private BinaryReader f;
		private ushort UnitsPerEM;
		public FontFile(string fName)
		{
			try
			{     
				// Any failure to open, whatever its cause, becomes the same generic exception.
				f = new BinaryReader(File.Open(fName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite));
			}

			catch (System.Exception)
			{
				throw new System.Exception("File does not exist");
				  
			}


		}

        public FontStats ParseFontFile()
		{
			uint OffSet;
			ushort[] CmapLines;
			ushort NumberOfHMetrics;
			int Type;
            FontStats ret = new FontStats();

	     	// unitsPerEm sits 18 bytes into head, after version, fontRevision, checkSumAdjustment,
	     	// magicNumber and flags. TrueType stores numbers big-endian while BinaryReader reads
	     	// little-endian, so every read goes through Endian.BigEndian.
	     	f.BaseStream.Position = (FindTable("head") + 18); // Get units per em
			UnitsPerEM = Endian.BigEndian(f.ReadUInt16());

			f.BaseStream.Position = (FindTable("hhea") + 4); // Get ascender height
            // Scaling to 1000 per em: an ascender of 1854 with 2048 units per em gives
            // 1854/2048*1000 ≈ 905.27, which rounds to 905.
            ret.Ascent = (int)Math.Round((double)Endian.BigEndian(f.ReadUInt16()) / UnitsPerEM * 1000);
            // The descender is signed and usually negative, so it is read as Int16 and keeps its
            // sign through scaling.
            ret.Descent = Endian.BigEndian(f.ReadInt16());
			ret.Descent = (int)Math.Round((double)ret.Descent / UnitsPerEM * 1000);

			f.BaseStream.Position += 2; // skip line gap
			ret.maxwidth = (UInt16)Math.Round((double)Endian.BigEndian(f.ReadUInt16()) / UnitsPerEM * 1000);

			// From offset 12, this skips the caret, extent and reserved fields to reach
			// numberOfHMetrics at hhea offset 34.
			f.BaseStream.Position += 22;
          
			NumberOfHMetrics = Endian.BigEndian(f.ReadUInt16()); // get the number of horizontal metric entries

			// Skips the cmap version. Type briefly holds the count of 8-byte encoding records
			// (platform, encoding, offset).
			f.BaseStream.Position = (FindTable("cmap") + 2);   
			Type = Endian.BigEndian(f.ReadUInt16());

			int t2 = 0;
			// The first Windows (3,1) or Macintosh (1,0) record is used, and its offset is
			// measured from the cmap start. On a mismatch the encoding read is undone, so the += 6
			// below always reaches the next record.
			for (t2 = 0; t2 < Type; t2 += 1)
			{
				int ID = Endian.BigEndian(f.ReadUInt16());
				if (ID == 3) // All windows fonts will have a 3 followed by a 1
				{
					ID = Endian.BigEndian(f.ReadUInt16());
					if (ID == 1)
					{
						OffSet = Endian.BigEndian(f.ReadUInt32());
						f.BaseStream.Position = (FindTable("cmap") + OffSet);
						break;
					}
					else
					{
						f.BaseStream.Position -= 2;
					}
				}// Handle TrueType Macintosh fonts by finding the right OffSet
				else if (ID == 1)
				{
					ID = Endian.BigEndian(f.ReadUInt16());
					if (ID == 0)
					{
						OffSet = Endian.BigEndian(f.ReadUInt32());
						f.BaseStream.Position = FindTable("cmap") + OffSet;
						break;
					}
					else
					{
						f.BaseStream.Position -= 2;
					}
				}
				// Any other platform, such as Unicode (0), is passed over.
            
				f.BaseStream.Position += 6;    // move to the next CMap sub table
            
			}
			if (t2 == Type) // neither a Windows nor a Macintosh sub table
			{
				throw new Exception("Font file not supported");
			}

			Type = Endian.BigEndian(f.ReadUInt16());


            if (Type == 0) // Byte Encoding Table
			{
				CmapLines = ParseByteEncodingTable();
			}

			else if (Type == 4) // Segment Mapping to Delta Values
			{
				CmapLines = ParseSegmentMappingTable();
			}

			else
			{
				throw new Exception("Font file not supported");
			}

			
			// MetricsTable parsing
            f.BaseStream.Position = FindTable("hmtx");

			ushort[] HorizMetricsList = new ushort[NumberOfHMetrics];
			OffSet = 0;

			for (t2 = 0; t2 < HorizMetricsList.Length; t2 += 1)
			{
				HorizMetricsList[t2] = Endian.BigEndian(f.ReadUInt16());
				f.BaseStream.Position += 2;

				OffSet = (OffSet + HorizMetricsList[t2]);
			}

            // The sum is divided as integers before scaling, so the average is truncated first.
            // For example, a sum of 2500 over 3 metrics gives 833.
            ret.avgwidth = (uint)Math.Round((double)(OffSet / NumberOfHMetrics) / UnitsPerEM * 1000);

			int[] FinalWidth = new int[CmapLines.Length];

			for (t2 = 0; t2 < CmapLines.Length; t2 += 1)
			{
				try
				{
					// A glyph index past the hmtx metrics throws, and the catch uses the last
					// advance width, which TrueType applies to every glyph beyond
					// numberOfHMetrics.
					FinalWidth[t2] = (int)Math.Round((double)(HorizMetricsList[CmapLines[t2]]) / UnitsPerEM * 1000);
				}
				catch (Exception)
				{
					FinalWidth[t2] = (int)Math.Round((double)(HorizMetricsList[HorizMetricsList.Length - 1]) / UnitsPerEM * 1000);
				}
			}
			ret.Widths = FinalWidth;
			f.Close();

            return ret;
        }

        /// <summary>
        /// Format 0: skips length and language, then reads one glyph byte per code from 0 to 255.
        /// </summary>
        private UInt16[] ParseByteEncodingTable()
        {
            ushort[] CmapLines;
            f.BaseStream.Position = f.BaseStream.Position + 4;

            CmapLines = new ushort[256]; // Maximum of 256 characters will be handled
            for (int t = 0; t <= 255; t += 1)
            {
                CmapLines[t] = f.ReadByte();
            }
            return CmapLines;
        }

        private UInt16[] ParseSegmentMappingTable()
        {
            ushort[] CmapLines;
            ushort[] endCount;
            ushort[] startCount;
            short[] idDelta;
            ushort[] idRangeOffset;
            // Skips length and language, halves segCountX2, then skips searchRange, entrySelector
            // and rangeShift.
            f.BaseStream.Position = f.BaseStream.Position + 4;

            int SegCount = Endian.BigEndian(f.ReadUInt16()) / 2;
            f.BaseStream.Position = f.BaseStream.Position + 6;

            CmapLines = new ushort[256]; // Maximum of 256 characters will be handled
            endCount = new ushort[SegCount];
            for (int t = 0; t < SegCount; t += 1)
            {
                endCount[t] = Endian.BigEndian(f.ReadUInt16());
            }

            f.BaseStream.Position = f.BaseStream.Position + 2; // skipping reservedPad
            startCount = new ushort[SegCount];
            for (int t = 0; t < SegCount; t += 1)
            {
                startCount[t] = Endian.BigEndian(f.ReadUInt16());
            }

            idDelta = new short[SegCount];
            for (int t = 0; t < SegCount; t += 1)
            {
                idDelta[t] = Endian.BigEndian(f.ReadInt16());
            }

            idRangeOffset = new ushort[SegCount];
            for (int t = 0; t < SegCount; t += 1)
            {
                idRangeOffset[t] = Endian.BigEndian(f.ReadUInt16());
            }

            // For segments with a nonzero idRangeOffset, each code gets a 1-based index into
            // glyphIdArray. idRangeOffset/2 counts words from the segment's own idRangeOffset
            // entry, and subtracting the SegCount - x - 1 entries after it measures from the array
            // start plus one. A zero therefore means no entry, and Last records the largest index
            // needed.
            int Last = 0;
            for (int x = 0; x < SegCount; x += 1)
            {
                // Segments are ordered by code, so once a segment starts above 255, no later one
                // can supply codes 0–255.
                if (startCount[x] > 255) // Only applies to fonts with greater than 255 characters
                    break;

                if (idRangeOffset[x] != 0)
                {
                    for (int c = startCount[x]; c <= endCount[x]; c += 1)
                    {
                        if (c <= 255)
                        {
                            CmapLines[c] = (ushort)(c - startCount[x] + idRangeOffset[x] / 2 - (SegCount - x - 1));
                            if (CmapLines[c] > Last)
                                Last = CmapLines[c];
                        }
                    }
                }
            }

            // The stream now sits just after idRangeOffset, at glyphIdArray, so only the first
            // Last words are read.
            ushort[] glyphindexarray = new ushort[Last];
            for (int t = 0; t < Last; t += 1)
            {
                glyphindexarray[t] = Endian.BigEndian(f.ReadUInt16());
            }

            int glyphindex = 0;
            for (int t = 0; t <= CmapLines.Length - 1; t += 1)
            {
                if (CmapLines[t] != 0)
                {
                    glyphindex = CmapLines[t];
                    glyphindex -= 1;
                    CmapLines[t] = glyphindexarray[glyphindex]; // Get the character position in glyphindexarray()
                }
            }

            // Segments with idRangeOffset 0 map directly as code + idDelta, wrapped to 16 bits.
            // For example, code 65 with idDelta -29 gives glyph 36.
            for (int x = 0; x < SegCount; x += 1)
            {
                if (startCount[x] > 255) // Only applies to fonts with greater than 255 characters
                    break;

                if (idRangeOffset[x] == 0)
                {
                    for (int c = startCount[x]; c <= endCount[x]; c += 1)
                    {
                        if (c <= 255)
                        {
                            CmapLines[c] = (ushort)(c + idDelta[x]);
                        }
                    }
                }
            }
            return CmapLines;
        }

		/// <summary>
		/// Scans the table directory, which starts at byte 12 and holds 16-byte entries (tag,
		/// checksum, offset, length). An entry is read in full only when its first tag byte
		/// matches. On a match the checksum is skipped and the table's file offset is returned.
		/// </summary>
		private int FindTable(string TableName)
        {
          int result = default;

            f.BaseStream.Position=12; //'Skip past the scaler type, numTables, searchrange, entryselector and rangeshift
        byte CurrentFontByte = f.ReadByte();
        bool ReturnOffSet = false;

        while (!ReturnOffSet)
        {
            // got through the file until the end of the table directory has been reached: 16 bytes per entry

            while (CurrentFontByte != TableName[0])
            {
                f.BaseStream.Position+=15;
                CurrentFontByte = f.ReadByte();
            }
            f.BaseStream.Position-=1;

            if (System.Text.Encoding.ASCII.GetString(f.ReadBytes(4)) == TableName)
            {
              f.BaseStream.Position+=4;  // CheckSum
                return  (int)Endian.BigEndian(f.ReadUInt32());
            }

            else // 16 bytes to the next table entry
            {
                // After the 4 tag bytes, 12 more bytes reach the next entry's start.
                f.BaseStream.Position+=12;
                    CurrentFontByte = f.ReadByte();
            }
       } 

      return result;
        }


    }
}
