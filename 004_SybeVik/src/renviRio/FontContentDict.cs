/*
 * Wraps raw font file bytes as a PDF stream object. SetStream stores the bytes. GetContentDict
 * later builds the object header from objectNum and the byte count, passes it through the base
 * class's GetUTF8Bytes, then appends the stream bytes and a code page 1252 trailer. SetStream must
 * come first, because the header reads contentStream.Length.
 */
using System;
using System.Text;
namespace SybeVik.renviRio
{             
     public class FontContentDict:ContentDict
     {
         private string   contentDictStart;   
         private string  contentDictEnd;      
  
         private  byte[] contentStream = null;

        public FontContentDict()
        {
            contentDictStart = null;
          
            contentDictEnd = null;
        }
     
        public void SetStream(byte[] stream)
        {
            contentStream = stream;
        }
        public byte[] GetContentDict(long filePos, ref int size)
        {
            // /Length and /Length1 both get the same value, the stream's byte count.
            contentDictStart = string.Format("{0} 0 obj<</Length {1} /Length1 {1}\r\n>>stream\r\n",objectNum,contentStream.Length);
           

            contentDictEnd = "\r\n\r\nendstream\r\nendobj\r\n";

            byte[] sbBytes = GetUTF8Bytes(contentDictStart, filePos, ref size);
            // Each resize leaves one spare byte at the end, and the next copy starts at Length -
            // 1, writing over the previous last byte. For example, a 40-byte header plus 1000
            // stream bytes gives a 1040-byte array whose final byte stays zero until the trailer
            // is copied over it.
            int tmpLength = sbBytes.Length - 1;
            System.Array.Resize(ref sbBytes, tmpLength + contentStream.Length + 1);
            System.Array.Copy(contentStream, 0, sbBytes, tmpLength, contentStream.Length);
            byte[] contentBytes = System.Text.Encoding.Unicode.GetBytes(contentDictEnd);
            var code1 = System.Text.Encoding.GetEncoding(1252);
            // The trailer is converted from UTF-16 to Windows-1252, so each of its ASCII
            // characters becomes a single byte.
            var bytes = System.Text.Encoding.Convert(Encoding.Unicode, code1, contentBytes);
            // size has already passed through GetUTF8Bytes for the header, and here it grows by
            // the stream and trailer byte counts.
            size = size + contentStream.Length + bytes.Length;
            tmpLength = sbBytes.Length - 1;
            System.Array.Resize(ref sbBytes, tmpLength + bytes.Length + 1);
            System.Array.Copy(bytes, 0, sbBytes, tmpLength, bytes.Length);
            
            return sbBytes;
        }
        

     }
}
