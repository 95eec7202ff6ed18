// Stands in for DevExpress.XtraEditors.ViewInfo (an editor's laid-out parts) and EditorButtonObjectInfoArgs (one editor
// button and where it lies in the editor). The latter is kept here: a DevExpress.XtraEditors.Drawing namespace would hide
// System.Drawing from files that write Drawing.X and import DevExpress.XtraEditors.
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
        public List<EditorButtonObjectInfoArgs> LeftButtons { get; } = new List<EditorButtonObjectInfoArgs>();
        public List<EditorButtonObjectInfoArgs> RightButtons { get; } = new List<EditorButtonObjectInfoArgs>();
    }

    public class EditorButtonObjectInfoArgs : Utils.Drawing.ObjectInfoArgs
    {
        public EditorButtonObjectInfoArgs(EditorButton button, Rectangle bounds) { Button = button; Bounds = bounds; }
        public EditorButton Button { get; }
    }
}
