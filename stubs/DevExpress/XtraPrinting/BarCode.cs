// Stands in for DevExpress.XtraPrinting.BarCode: symbology settings a report barcode keeps.
namespace DevExpress.XtraPrinting.BarCode
{
    public enum BarCodeOrientation { Normal, UpsideDown, RotateLeft, RotateRight }
    public enum QRCodeCompactionMode { AlphaNumeric, Numeric, Byte }
    public enum QRCodeErrorCorrectionLevel { L, M, Q, H }
    /// <summary>
    /// Versions stop at 5 in this stub, while DevExpress lists QR versions up to 40.
    /// </summary>
    public enum QRCodeVersion { AutoVersion, Auto = AutoVersion, Version1, Version2, Version3, Version4, Version5 }

    public abstract class BarCodeGeneratorBase { }

    public class Code128Generator : BarCodeGeneratorBase { }

    public class QRCodeGenerator : BarCodeGeneratorBase
    {
        public QRCodeCompactionMode CompactionMode { get; set; } = QRCodeCompactionMode.AlphaNumeric;
        public QRCodeErrorCorrectionLevel ErrorCorrectionLevel { get; set; } = QRCodeErrorCorrectionLevel.L;
        public QRCodeVersion Version { get; set; }
        public Drawing.ImageSource Logo { get; set; }
    }

    public class QRCodeGS1Generator : QRCodeGenerator { }
}
