// Stands in for DevExpress.XtraBars.Docking2010: the button style enum and the event arguments of a clicked
// or checked header button (the button itself, as the sender gave it).
using System;

namespace DevExpress.XtraBars.Docking2010
{
    public enum ButtonStyle { PushButton = 0, CheckButton = 1 }

    public delegate void BaseButtonEventHandler(object sender, BaseButtonEventArgs e);

    public class BaseButtonEventArgs : EventArgs
    {
        public BaseButtonEventArgs(object button) { Button = button; }
        public object Button { get; }
    }
}
