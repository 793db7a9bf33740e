/*
 * Turns an image file into a PDF image XObject. CreateImageDict reads the whole file into memory,
 * takes its pixel size from System.Drawing.Bitmap, and builds the header and trailer text.
 * GetImageDict later passes these with the bytes to the base class's GetImageBytes, so
 * CreateImageDict must run first to fill them.
 */
using System;

namespace SybeVik.renviRio
{                    
    public class ImageDict : PdfObject
    {
        // A PDF Image Dictionary
        private string imageDictStart;     
        private string imageDictEnd;       
       
        private byte[] imagebytes;



        public string PDFImageName;

        public ImageDict()
        {
            PDFImageName = null;
            imagebytes = null;
            imageDictEnd = null; 
            imageDictStart = null;
        }

        public void CreateImageDict(string ImageName, string ImagePath)
        {
            int imageHeight, imageWidth;
            using (System.IO.FileStream srcfile = System.IO.File.OpenRead(ImagePath))
            {

                // Every failure inside this block, including a short read or a file longer than
                // int.MaxValue, is replaced by one generic exception naming the path.
                try
                {
                    var IFile = new System.IO.FileInfo(ImagePath);

                    int NFileLength = Convert.ToInt32(IFile.Length);
                    imagebytes = new byte[NFileLength];
                    System.Drawing.Bitmap bitmap1 = new System.Drawing.Bitmap(ImagePath);
                    imageWidth = bitmap1.Width;
                    imageHeight = bitmap1.Height;
                    bitmap1.Dispose();
                    if (imagebytes.Length != srcfile.Read(imagebytes, 0, imagebytes.Length))
                    {
                        throw new Exception(string.Format("error occurred whilst reading image file ", ImagePath));
                    }



                }
                catch (Exception)
                {
                    throw new Exception(string.Format("Error opening/reading from '{0}'", ImagePath));

                }
            } /* Dispose of The FileStream */


            // #########   Image Stream Parsing  ##########
            int ftotallength = imagebytes.Length;
            PDFImageName = ImageName;

            // The file bytes are embedded unchanged and declared as /DCTDecode (JPEG) data in
            // DeviceRGB with 8 bits per component. /Length is the file size in bytes.
            imageDictStart = string.Format("{0} 0 obj<</Name /{1}\r\n /Type /XObject\r\n /Subtype /Image\r\n /Width {2}" +
                                           "\r\n /Height {3}\r\n /Length {4}\r\n /Filter /DCTDecode\r\n /ColorSpace " +
                                           "/DeviceRGB\r\n /BitsPerComponent 8\r\n>>\r\nstream\r\n",objectNum,
                                           ImageName, imageWidth.ToString(), imageHeight.ToString(), ftotallength.ToString());
            imageDictEnd = "\r\nendstream\r\nendobj\r\n";

        }
        
        public byte[] GetImageDict(long filePos, ref int size)
        {
            return GetImageBytes(imageDictStart, imageDictEnd, imagebytes, filePos, ref size);
        }
    }
}
