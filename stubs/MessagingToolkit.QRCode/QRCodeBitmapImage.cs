// Stand-in for MessagingToolkit.QRCode.Codec.Data.QRCodeBitmapImage: the bitmap handed to the decoder.
using System.Drawing;

namespace MessagingToolkit.QRCode.Codec.Data
{
    public class QRCodeBitmapImage
    {
        public QRCodeBitmapImage(Bitmap image) { Bitmap = image; }

        public Bitmap Bitmap { get; }
    }
}
