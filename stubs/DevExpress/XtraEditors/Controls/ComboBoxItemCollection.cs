// Stands in for DevExpress.XtraEditors.Controls.ComboBoxItemCollection: the items of a combo box editor.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace DevExpress.XtraEditors.Controls
{
    public class ComboBoxItemCollection : Collection<object>
    {
        private int updating;
        public event EventHandler CollectionChanged;
        public void AddRange(IEnumerable items) { BeginUpdate(); foreach (var i in items) Add(i); EndUpdate(); }
        public void AddRange(object[] items) => AddRange((IEnumerable)items);
        public void BeginUpdate() => updating++;
        public void EndUpdate() { if (--updating <= 0) { updating = 0; Changed(); } }
        public void Remove(int index) => RemoveAt(index);
        public void Assign(ComboBoxItemCollection items) { BeginUpdate(); Clear(); foreach (var i in items) Add(i); EndUpdate(); }
        public object[] ToArray() { var a = new object[Count]; CopyTo(a, 0); return a; }
        protected override void InsertItem(int index, object item) { base.InsertItem(index, item); Changed(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); Changed(); }
        protected override void ClearItems() { base.ClearItems(); Changed(); }
        protected override void SetItem(int index, object item) { base.SetItem(index, item); Changed(); }
        private void Changed() { if (updating == 0) CollectionChanged?.Invoke(this, EventArgs.Empty); }
    }
}
