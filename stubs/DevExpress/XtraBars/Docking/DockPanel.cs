// Stands in for DevExpress.XtraBars.Docking: a dock panel is a plain Panel docked by its DockingStyle; its container
// is a Panel too; the dock manager keeps the form and its root panels (a root panel not yet on the form is put there).
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.XtraBars.Docking
{
    public enum DockingStyle { Float, Top, Bottom, Left, Right, Fill }

    public class DockPanel : Panel
    {
        private DockingStyle dock = DockingStyle.Float;

        /// <summary>Where the panel docks; Float leaves it where it is placed.</summary>
        public new DockingStyle Dock
        {
            get => dock;
            set
            {
                dock = value;
                switch (value)
                {
                    case DockingStyle.Top: base.Dock = DockStyle.Top; break;
                    case DockingStyle.Bottom: base.Dock = DockStyle.Bottom; break;
                    case DockingStyle.Left: base.Dock = DockStyle.Left; break;
                    case DockingStyle.Right: base.Dock = DockStyle.Right; break;
                    case DockingStyle.Fill: base.Dock = DockStyle.Fill; break;
                    default: base.Dock = DockStyle.None; break;
                }
            }
        }

        /// <summary>Whether the child panels share the space as tabs (kept; they are shown docked here).</summary>
        public bool Tabbed { get; set; }
    }

    public class ControlContainer : Panel
    {
    }

    public class DockPanelCollection : Collection<DockPanel>
    {
        internal DockManager Manager;
        public void AddRange(DockPanel[] panels) { foreach (var p in panels) Add(p); }
        protected override void InsertItem(int index, DockPanel panel)
        {
            base.InsertItem(index, panel);
            Manager?.Place(panel);
        }
    }

    public class DockManager : Component, ISupportInitialize
    {
        private ContainerControl form;
        public DockManager() { RootPanels.Manager = this; }
        public DockManager(IContainer container) : this() { container?.Add(this); }

        public DockPanelCollection RootPanels { get; } = new DockPanelCollection();

        public ContainerControl Form
        {
            get => form;
            set { form = value; foreach (var p in RootPanels) Place(p); }
        }

        internal void Place(DockPanel panel)
        {
            if (form != null && panel != null && panel.Parent == null) form.Controls.Add(panel);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
