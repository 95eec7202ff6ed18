// Stand-in for TwainDotNet.Twain: there is no TWAIN data source here, so choosing a source or
// starting a scan fails with TwainException, as the real library does when no scanner is installed.
using System;

namespace TwainDotNet
{
    public class Twain
    {
        public Twain(IWindowsMessageHook messageHook)
        {
            MessageHook = messageHook ?? throw new ArgumentNullException(nameof(messageHook));
        }

        private IWindowsMessageHook MessageHook { get; }

#pragma warning disable CS0067 // raised by a scan, and no scan starts here
        public event EventHandler<TransferImageEventArgs> TransferImage;

        public event EventHandler<ScanningCompleteEventArgs> ScanningComplete;
#pragma warning restore CS0067

        public void SelectSource() => throw NoSource();

        public void StartScanning(ScanSettings settings)
        {
            if (settings == null) throw new ArgumentNullException(nameof(settings));
            throw NoSource();
        }

        private static TwainException NoSource() => new TwainException("No TWAIN data source (scanner) is available.");
    }

    public interface IWindowsMessageHook
    {
    }

    public class TwainException : ApplicationException
    {
        public TwainException(string message) : base(message) { }
    }
}
