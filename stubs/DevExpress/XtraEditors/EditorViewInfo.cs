// Stands in for DevExpress.XtraEditors.ViewInfo (an editor's laid-out parts) and DevExpress.XtraEditors.Drawing
// EditorButtonObjectInfoArgs (one editor button and where it lies in the editor).
using System.Collections.Generic;
using System.Drawing;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors.ViewInfo
{
    public class BaseEditViewInfo
    {
        internal BaseEditViewInfo(BaseEdit owner) { OwnerEdit = owner; Bounds = owner.ClientRectangle; }
        public BaseEdit OwnerEdit { get; }
        public Rectangle Bounds { get; }
    }

    /// <summary>A button editor's buttons as laid out now, in the editor's client coordinates.</summary>
    public class ButtonEditViewInfo : BaseEditViewInfo
    {
        internal ButtonEditViewInfo(BaseEdit owner) : base(owner) { }
        public List<Drawing.EditorButtonObjectInfoArgs> LeftButtons { get; } = new List<Drawing.EditorButtonObjectInfoArgs>();
        public List<Drawing.EditorButtonObjectInfoArgs> RightButtons { get; } = new List<Drawing.EditorButtonObjectInfoArgs>();
    }
}

namespace DevExpress.XtraEditors.Drawing
{
    public class EditorButtonObjectInfoArgs : Utils.Drawing.ObjectInfoArgs
    {
        public EditorButtonObjectInfoArgs(EditorButton button, Rectangle bounds) { Button = button; Bounds = bounds; }
        public EditorButton Button { get; }
    }
}
