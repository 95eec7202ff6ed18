// Stands in for DevExpress DevExpress.XtraGrid.Views.BandedGrid: the banded grid view; its columns are shown in band order.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid.Views.BandedGrid
{
    public class BandedGridView : GridView
    {
        public BandedGridView() { Bands = new GridBandCollection(this, null); }
        public BandedGridView(GridControl grid) : this() { GridControl = grid; }

        public GridBandCollection Bands { get; }
        public new BandedGridOptionsView OptionsView => (BandedGridOptionsView)base.OptionsView;
        public new BandedViewAppearances Appearance => (BandedViewAppearances)base.Appearance;
        internal override GridOptionsView CreateOptionsView() => new BandedGridOptionsView();
        internal override GridViewAppearances CreateAppearances() => new BandedViewAppearances();

        internal override IEnumerable<GridColumn> ShownColumns
        {
            get
            {
                // Only leaf bands' Visible flags are checked, so a visible leaf under a hidden
                // parent still shows its columns; DevExpress hides the child bands of a hidden
                // band.
                var inBands = Bands.AllBands().Where(b => b.Visible).SelectMany(b => b.Columns.Cast<BandedGridColumn>().Where(c => c.Visible).OrderBy(c => c.RowIndex).ThenBy(c => c.ColVIndex)).ToList();
                // Visible columns that belong to no band are appended after the banded ones in
                // this stub, whereas DevExpress shows a banded view's columns only inside bands.
                return inBands.Concat(VisibleColumnsList.Where(c => !inBands.Contains(c)));
            }
        }
    }

    public class BandedGridOptionsView : GridOptionsView
    {
        public bool ShowBands { get; set; } = true;
    }

    public class BandedViewAppearances : GridViewAppearances
    {
        public AppearanceObject BandPanel { get; } = new AppearanceObject();
    }

    public class GridBand
    {
        internal BandedGridView view;
        public GridBand() { Columns = new GridBandColumnCollection(this); Children = new GridBandCollection(null, this); }
        public string Name { get; set; } = "";
        public string Caption { get; set; } = "";
        public int Width { get; set; } = 75;
        public int MinWidth { get; set; }
        public bool Visible { get; set; } = true;
        /// <summary>
        /// This stub gives the band's place among the view's top-level Bands even when the band is
        /// hidden, and -1 for any child band; DevExpress gives -1 for a hidden band.
        /// </summary>
        public int VisibleIndex => view == null ? -1 : view.Bands.IndexOf(this);
        public FixedStyle Fixed { get; set; }
        public object Tag { get; set; }
        public GridBand ParentBand { get; internal set; }
        public GridBandColumnCollection Columns { get; }
        public GridBandCollection Children { get; }
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
    }

    public class GridBandOptions
    {
        public bool AllowMove { get; set; } = true;
        public bool AllowSize { get; set; } = true;
        public bool ShowCaption { get; set; } = true;
    }

    public class GridBandCollection : CollectionBase
    {
        readonly BandedGridView view;
        readonly GridBand parent;
        internal GridBandCollection(BandedGridView view, GridBand parent) { this.view = view; this.parent = parent; }
        BandedGridView View => view ?? parent?.view;
        public GridBand this[int index] => (GridBand)InnerList[index];
        public GridBand this[string name] => InnerList.Cast<GridBand>().FirstOrDefault(b => b.Name == name);
        public GridBand Add(GridBand band) { band.view = View; band.ParentBand = parent; InnerList.Add(band); View?.LayoutChanged(); return band; }
        public void AddRange(GridBand[] bands) { foreach (var b in bands) Add(b); }
        public int IndexOf(GridBand band) => InnerList.IndexOf(band);
        public bool Contains(GridBand band) => InnerList.Contains(band);
        public void Remove(GridBand band) { InnerList.Remove(band); View?.LayoutChanged(); }
        /// <summary>Moves the band to the given position in this collection.</summary>
        public void MoveTo(int newIndex, GridBand band)
        {
            if (!InnerList.Contains(band)) return;
            InnerList.Remove(band);
            InnerList.Insert(Math.Max(0, Math.Min(newIndex, InnerList.Count)), band);
            View?.LayoutChanged();
        }
        internal IEnumerable<GridBand> AllBands()
        {
            foreach (GridBand b in InnerList)
            {
                if (b.Children.Count == 0) yield return b;
                else foreach (var c in b.Children.AllBands()) yield return c;
            }
        }
    }

    public class GridBandColumnCollection : CollectionBase
    {
        readonly GridBand band;
        internal GridBandColumnCollection(GridBand band) { this.band = band; }
        public BandedGridColumn this[int index] => (BandedGridColumn)InnerList[index];
        public void Add(BandedGridColumn column)
        {
            column.OwnerBand?.Columns.InnerList.Remove(column);
            column.OwnerBand = band;
            if (column.ColVIndex < 0) column.ColVIndex = InnerList.Count;
            InnerList.Add(column);
            band.view?.LayoutChanged();
        }
        public void AddRange(BandedGridColumn[] columns) { foreach (var c in columns) Add(c); }
        public bool Contains(BandedGridColumn column) => InnerList.Contains(column);
        public void Remove(BandedGridColumn column) { InnerList.Remove(column); column.OwnerBand = null; band.view?.LayoutChanged(); }
    }

    public class BandedGridColumn : GridColumn
    {
        int colVIndex = -1;
        public GridBand OwnerBand { get; internal set; }
        public int RowIndex { get; set; }
        public int RowCount { get; set; } = 1;
        public int ColVIndex { get => colVIndex; set { colVIndex = value; View?.LayoutChanged(); } }
    }
}
