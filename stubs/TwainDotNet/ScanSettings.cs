// Stand-in for TwainDotNet.ScanSettings and ResolutionSettings: the options handed to StartScanning.
namespace TwainDotNet
{
    public class ScanSettings
    {
        public bool UseDocumentFeeder { get; set; }
        public bool ShowTwainUI { get; set; }
        public bool ShowProgressIndicatorUI { get; set; }
        public bool UseDuplex { get; set; }
        public bool ShouldTransferAllPages { get; set; }
        public ResolutionSettings Resolution { get; set; }
    }

    public class ResolutionSettings
    {
        public int Dpi { get; set; }
        public bool Colour { get; set; }

        public static ResolutionSettings ColourPhotocopier => new ResolutionSettings { Dpi = 300, Colour = true };
    }
}
