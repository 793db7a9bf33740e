using System;
using System.Text;

namespace SybeVik.renviRio
{
    /// <summary>
    /// An indirect object of a PDF file. The byte arrays it gives carry one spare byte at the end,
    /// which a dictionary that appends a stream writes over; size is the count of bytes to write.
    /// filePos is where the caller writes the object; the bytes do not depend on it.
    /// </summary>
    public class PdfObject
    {
        public int objectNum;

        public byte[] GetUTF8Bytes(string text, long filePos, ref int size)
        {
            byte[] textBytes = Encoding.UTF8.GetBytes(text);
            byte[] result = new byte[textBytes.Length + 1];
            Array.Copy(textBytes, result, textBytes.Length);
            size = textBytes.Length;
            return result;
        }

        /// <summary>
        /// The dictionary's start, the stream data and the dictionary's end, one after another.
        /// </summary>
        public byte[] GetImageBytes(string start, string end, byte[] data, long filePos, ref int size)
        {
            byte[] startBytes = Encoding.UTF8.GetBytes(start);
            byte[] endBytes = Encoding.UTF8.GetBytes(end);
            size = startBytes.Length + data.Length + endBytes.Length;
            byte[] result = new byte[size + 1];
            Array.Copy(startBytes, result, startBytes.Length);
            Array.Copy(data, 0, result, startBytes.Length, data.Length);
            Array.Copy(endBytes, 0, result, startBytes.Length + data.Length, endBytes.Length);
            return result;
        }
    }

    /// <summary>
    /// An object that holds a content stream.
    /// </summary>
    public class ContentDict : PdfObject
    {
    }
}
