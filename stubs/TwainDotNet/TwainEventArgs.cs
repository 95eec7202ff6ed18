// Stand-in for TwainDotNet's TransferImageEventArgs and ScanningCompleteEventArgs.
using System;
using System.Drawing;

namespace TwainDotNet
{
    public class TransferImageEventArgs : EventArgs
    {
        public TransferImageEventArgs(Bitmap image) { Image = image; }

        public Bitmap Image { get; }
    }

    public class ScanningCompleteEventArgs : EventArgs
    {
        public ScanningCompleteEventArgs(Exception exception) { Exception = exception; }

        public Exception Exception { get; }
    }
}
