// Stand-in for MessagingToolkit.QRCode.Codec.QRCodeDecoder: reads the QR code with ZXing.Net.
using System;
using MessagingToolkit.QRCode.Codec.Data;
using ZXing;
using ZXing.Common;

namespace MessagingToolkit.QRCode.Codec
{
    public class QRCodeDecoder
    {
        public string Decode(QRCodeBitmapImage image)
        {
            var reader = new BarcodeReader
            {
                Options = new DecodingOptions { PossibleFormats = new[] { BarcodeFormat.QR_CODE }, TryHarder = true }
            };
            var result = reader.Decode(image.Bitmap);
            if (result == null) throw new InvalidOperationException("No QR code was found in the image.");
            return result.Text;
        }
    }
}
