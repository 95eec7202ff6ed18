// Stand-in for TwainDotNet.WinFroms.WinFormsWindowMessageHook (the namespace is spelled as in the
// library): ties the scanner session to a form's window.
using System;
using System.Windows.Forms;

namespace TwainDotNet.WinFroms
{
    public class WinFormsWindowMessageHook : IWindowsMessageHook
    {
        public WinFormsWindowMessageHook(Form window)
        {
            Window = window ?? throw new ArgumentNullException(nameof(window));
        }

        internal Form Window { get; }
    }
}
