// Stands in for DevExpress.XtraEditors.Controls.EditorButton: a button of a button edit, with its collection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using DevExpress.Utils;

namespace DevExpress.XtraEditors.Controls
{
    public class EditorButton
    {
        public EditorButton() { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public EditorButton(ButtonPredefines kind, string caption) : this(kind) { Caption = caption; }
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft, ImageLocation imageLocation, Image image)
            : this(kind, caption) { Width = width; Enabled = enabled; Visible = visible; IsLeft = isLeft; ImageOptions.Location = imageLocation; ImageOptions.Image = image; }
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft, EditorButtonImageOptions imageOptions,
            KeyShortcut shortcut, AppearanceObject appearance, AppearanceObject appearanceHovered, AppearanceObject appearancePressed, AppearanceObject appearanceDisabled,
            string toolTip, object tag, SuperToolTip superTip, ToolTipAnchor toolTipAnchor)
            : this(kind, caption)
        {
            Width = width; Enabled = enabled; Visible = visible; IsLeft = isLeft; ImageOptions = imageOptions ?? new EditorButtonImageOptions();
            Shortcut = shortcut; ToolTip = toolTip; Tag = tag; SuperTip = superTip;
            // appearanceHovered, appearancePressed, appearanceDisabled and toolTipAnchor are
            // ignored in this stub. The DevExpress constructor applies them to the button.
            if (appearance != null) Appearance.Assign(appearance);
        }
        public EditorButton(object tag, ButtonPredefines kind) : this(kind) { Tag = tag; }

        private ButtonPredefines kind;
        private string caption = "";
        private bool enabled = true, visible = true;
        public ButtonPredefines Kind { get => kind; set { kind = value; Collection?.NotifyChanged(); } }
        public string Caption { get => caption; set { caption = value ?? ""; Collection?.NotifyChanged(); } }
        public int Width { get; set; } = -1;
        public bool Enabled { get => enabled; set { enabled = value; Collection?.NotifyChanged(); } }
        public bool Visible { get => visible; set { visible = value; Collection?.NotifyChanged(); } }
        public bool IsLeft { get; set; }
        public object Tag { get; set; }
        public string ToolTip { get; set; } = "";
        public SuperToolTip SuperTip { get; set; }
        public KeyShortcut Shortcut { get; set; }
        public EditorButtonImageOptions ImageOptions { get; set; } = new EditorButtonImageOptions();
        public Image Image { get => ImageOptions.Image; set => ImageOptions.Image = value; }
        public ImageLocation ImageLocation { get => ImageOptions.Location; set => ImageOptions.Location = value; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHovered { get; } = new AppearanceObject();
        public AppearanceObject AppearancePressed { get; } = new AppearanceObject();
        public EditorButtonCollection Collection { get; internal set; }
        public int Index => Collection?.IndexOf(this) ?? -1;
    }

    public class EditorButtonImageOptions : ImageCollectionImageOptions
    {
        public ImageLocation Location { get; set; }
    }

    public class EditorButtonCollection : CollectionBase, IEnumerable<EditorButton>
    {
        public event EventHandler CollectionChanged;
        public EditorButton this[int index] { get => (EditorButton)List[index]; set => List[index] = value; }
        public EditorButton this[string caption] { get { foreach (EditorButton b in List) if (b.Caption == caption) return b; return null; } }
        public void Add(EditorButton button) => List.Add(button);
        public void AddRange(EditorButton[] buttons) { foreach (var b in buttons) Add(b); }
        public void Insert(int index, EditorButton button) => List.Insert(index, button);
        public void Remove(EditorButton button) => List.Remove(button);
        public bool Contains(EditorButton button) => List.Contains(button);
        public int IndexOf(EditorButton button) => List.IndexOf(button);
        public int VisibleCount { get { int n = 0; foreach (EditorButton b in List) if (b.Visible) n++; return n; } }
        public void Assign(EditorButtonCollection other) { Clear(); foreach (EditorButton b in other) Add(b); }
        protected override void OnInsertComplete(int index, object value) { ((EditorButton)value).Collection = this; Changed(); }
        protected override void OnSetComplete(int index, object oldValue, object newValue) { ((EditorButton)newValue).Collection = this; Changed(); }
        protected override void OnRemoveComplete(int index, object value) => Changed();
        protected override void OnClearComplete() => Changed();
        internal void NotifyChanged() => Changed();
        private void Changed() => CollectionChanged?.Invoke(this, EventArgs.Empty);
        public new IEnumerator<EditorButton> GetEnumerator() { foreach (EditorButton b in List) yield return b; }
        IEnumerator<EditorButton> IEnumerable<EditorButton>.GetEnumerator() => GetEnumerator();
    }
}
