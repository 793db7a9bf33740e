/*
 * Checks the metrics FontFile reads from installed TrueType fonts, then the exact bytes of three
 * PDF objects. The objects are a font descriptor built from those metrics, a font stream holding
 * the whole font file, and an image XObject built from a JPEG written to the temp folder. The test
 * also compares each byte count returned through size with the expected layout.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using NUnit.Framework;
using SybeVik.renviRio;

namespace SybeVik.Tests
{
    /// <summary>
    /// FontFile on a TrueType font from Debian's fonts-dustin, whose own metrics (2048 units to the
    /// em) are given here in PDF units, and the bytes of the PDF objects built from it.
    /// </summary>
    [TestFixture]
    public class PdfObjectTests
    {
        /// <summary>
        /// An absolute path, so both tests need this font installed.
        /// </summary>
        private const string Font = "/usr/share/fonts/truetype/dustin/Swift.ttf";

        [Test]
        public void FontFileGivesTheFontsMetricsInThousandthsOfAnEm()
        {
            // The expected values hold only for this exact font file.
            FontStats stats = new FontFile(Font).ParseFontFile();
            Assert.That(stats.Ascent, Is.EqualTo(790));
            Assert.That(stats.Descent, Is.EqualTo(-336));
            Assert.That(stats.maxwidth, Is.EqualTo(737));
            Assert.That(stats.avgwidth, Is.EqualTo(493));
            // Widths is indexed by character code, so a char such as 'A' indexes it directly.
            Assert.That(stats.Widths.Length, Is.EqualTo(256));
            Assert.That(stats.Widths['A'], Is.EqualTo(723));
            Assert.That(stats.Widths[' '], Is.EqualTo(306));
            // Dustismo's first character map is a Unicode one, passed over for the Macintosh one.
            stats = new FontFile("/usr/share/fonts/truetype/dustin/Dustismo.ttf").ParseFontFile();
            Assert.That(stats.Widths['A'], Is.EqualTo(562));
        }

        private static string Text(byte[] bytes, int size)
        {
            // Code page 1252 turns each byte into one char, so string lengths equal byte counts,
            // which the size and offset checks below rely on.
            return Encoding.GetEncoding(1252).GetString(bytes, 0, size);
        }

        [Test]
        public void ObjectsHoldTheirDictionaryAndStreamAndCountTheirBytes()
        {
            // Each Get call overwrites size, so one variable serves all three objects.
            int size = 0;
            var descriptor = new FontDescriptorDict { objectNum = 5 };
            descriptor.CreateFontDescriptorDict("Swift", 6, new FontFile(Font).ParseFontFile());
            // No asserted text includes the file position passed here.
            byte[] bytes = descriptor.GetFontDescriptorDict(100, ref size);
            Assert.That(Text(bytes, size), Does.StartWith("5 0 obj<</Type/FontDescriptor/FontName /Swift/Flags 32/ItalicAngle 0/Ascent 790/Descent -336/"));
            Assert.That(Text(bytes, size), Does.EndWith("/FontFile2 6 0 R>>\r\nendobj\r\n"));

            byte[] font = File.ReadAllBytes(Font);
            var content = new FontContentDict { objectNum = 6 };
            content.SetStream(font);
            bytes = content.GetContentDict(200, ref size);
            // The font stream's dictionary gives the file's byte count both as /Length and as
            // /Length1.
            string head = "6 0 obj<</Length " + font.Length + " /Length1 " + font.Length + "\r\n>>stream\r\n";
            const string tail = "\r\n\r\nendstream\r\nendobj\r\n";
            // size must count exactly head, data and tail, leaving out any spare byte at the
            // array's end.
            Assert.That(size, Is.EqualTo(head.Length + font.Length + tail.Length));
            Assert.That(Text(bytes, head.Length), Is.EqualTo(head));
            // Compared as bytes, not text, since the font file is binary.
            Assert.That(bytes.Skip(head.Length).Take(font.Length), Is.EqualTo(font));
            Assert.That(Text(bytes, size).Substring(head.Length + font.Length), Is.EqualTo(tail));

            string jpeg = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".jpg");
            // A fresh 40 by 30 bitmap saved as JPEG gives a real image file whose width and height
            // the dictionary must report.
            using (var picture = new Bitmap(40, 30))
            {
                picture.Save(jpeg, ImageFormat.Jpeg);
            }
            byte[] data = File.ReadAllBytes(jpeg);
            var image = new ImageDict { objectNum = 7 };
            image.CreateImageDict("Im1", jpeg);
            bytes = image.GetImageDict(300, ref size);
            string text = Text(bytes, size);
            Assert.That(text, Does.StartWith("7 0 obj<</Name /Im1\r\n /Type /XObject\r\n /Subtype /Image\r\n /Width 40\r\n /Height 30\r\n /Length " + data.Length + "\r\n"));
            // The stream's offset is found from this marker, because the assertion above does not
            // fix what lies between /Length and the marker.
            int start = text.IndexOf(">>\r\nstream\r\n") + ">>\r\nstream\r\n".Length;
            Assert.That(bytes.Skip(start).Take(data.Length), Is.EqualTo(data));
            Assert.That(text.Substring(start + data.Length), Is.EqualTo("\r\nendstream\r\nendobj\r\n"));
        }
    }
}
