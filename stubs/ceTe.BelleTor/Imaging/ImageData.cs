// Stand-in for the ceTe.BelleTor image data (not the maker's code): holds encoded image bytes for PDFsharp.
using System.Drawing.Imaging;
using System.IO;
using PdfSharp.Drawing;

namespace ceTe.BelleTor.Imaging
{
    public abstract class ImageData
    {
        private readonly byte[] bytes;

        internal ImageData(byte[] bytes)
        {
            this.bytes = bytes;
        }

        internal XImage CreateXImage()
        {
            return XImage.FromStream(new MemoryStream(bytes, false));
        }
    }

    public class JpegImageData : ImageData
    {
        /// <summary>Reads the whole JPEG stream, from its start when it can seek.</summary>
        public JpegImageData(Stream stream) : base(ReadAll(stream))
        {
        }

        private static byte[] ReadAll(Stream stream)
        {
            if (stream.CanSeek) stream.Position = 0;
            using (var ms = new MemoryStream())
            {
                stream.CopyTo(ms);
                return ms.ToArray();
            }
        }
    }

    public class BitmapImageData : ImageData
    {
        public BitmapImageData(System.Drawing.Bitmap bitmap) : base(Encode(bitmap))
        {
        }

        private static byte[] Encode(System.Drawing.Bitmap bitmap)
        {
            using (var ms = new MemoryStream())
            {
                bitmap.Save(ms, ImageFormat.Png);
                return ms.ToArray();
            }
        }
    }
}
