// Stands in for DevExpress DevExpress.XtraGrid.Views.Base: the base of every grid view.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.XtraGrid.Views.Base
{
    public abstract class BaseView : Component, ISupportInitialize
    {
        GridControl grid;
        int updateLock;

        public GridControl GridControl { get => grid; set { grid = value; OnGridControlChanged(); } }
        internal virtual void OnGridControlChanged() { }
        public string Name { get; set; } = "";
        public object Tag { get; set; }
        public BaseView SourceView { get; internal set; }
        public virtual bool IsEditing => false;
        /// <summary>
        /// Always false here, even between BeginInit and EndInit; the DevExpress view reports true
        /// while it is being initialized.
        /// </summary>
        public bool IsLoading => false;
        protected bool IsLocked => updateLock > 0;

        public event EventHandler DataSourceChanged;
        public event KeyEventHandler KeyDown;
        public event KeyEventHandler KeyUp;
        public event KeyPressEventHandler KeyPress;
        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event MouseEventHandler MouseMove;
        public event MouseEventHandler MouseWheel;
        internal void RaiseMouseWheel(MouseEventArgs e) => MouseWheel?.Invoke(this, e);
        public event EventHandler GotFocus;
        public event EventHandler LostFocus;

        protected void RaiseDataSourceChanged() => DataSourceChanged?.Invoke(this, EventArgs.Empty);
        internal void RaiseKeyDown(KeyEventArgs e) => KeyDown?.Invoke(this, e);
        internal void RaiseKeyUp(KeyEventArgs e) => KeyUp?.Invoke(this, e);
        internal void RaiseKeyPress(KeyPressEventArgs e) => KeyPress?.Invoke(this, e);
        internal void RaiseClick(EventArgs e) => Click?.Invoke(this, e);
        internal void RaiseDoubleClick(EventArgs e) => DoubleClick?.Invoke(this, e);
        internal void RaiseMouseDown(MouseEventArgs e) => MouseDown?.Invoke(this, e);
        internal void RaiseMouseUp(MouseEventArgs e) => MouseUp?.Invoke(this, e);
        internal void RaiseMouseMove(MouseEventArgs e) => MouseMove?.Invoke(this, e);
        internal void RaiseGotFocus() => GotFocus?.Invoke(this, EventArgs.Empty);
        internal void RaiseLostFocus() => LostFocus?.Invoke(this, EventArgs.Empty);

        public void BeginInit() => BeginUpdate();
        public void EndInit() => EndUpdate();
        public virtual void BeginUpdate() { updateLock++; }
        public virtual void EndUpdate() { if (updateLock > 0 && --updateLock == 0) LayoutChanged(); }
        public void BeginDataUpdate() => BeginUpdate();
        public void EndDataUpdate() { RefreshData(); EndUpdate(); }
        public virtual void RefreshData() { }
        public virtual void LayoutChanged() { if (!IsLocked) grid?.SyncView(); }
        public void Invalidate() => grid?.SyncView();
        public void Refresh() => grid?.SyncView();
        public virtual void PopulateColumns() { }
        public virtual void PopulateColumns(object dataSource) { }
        public bool Focus() { grid?.Focus(); return grid != null; }

        public void ExportToXlsx(string path) => DevExpress.Export.GridExporter.Export(this, path, DevExpress.Export.ExportFormat.Xlsx);
        /// <summary>
        /// The options argument is ignored here and in the CSV overload below, so both exports
        /// always run with default settings; DevExpress applies the export options it is given.
        /// </summary>
        public void ExportToXlsx(string path, object options) => ExportToXlsx(path);
        public void ExportToCsv(string path, object options) => ExportToCsv(path);
        public void ExportToCsv(string path) => DevExpress.Export.GridExporter.Export(this, path, DevExpress.Export.ExportFormat.Csv);
        public void ShowPrintPreview() => DevExpress.Export.GridExporter.Preview(this);
        /// <summary>
        /// Opens the same preview as ShowPrintPreview instead of sending the view to a printer, as
        /// the DevExpress Print does.
        /// </summary>
        public void Print() => DevExpress.Export.GridExporter.Preview(this);
    }
}
