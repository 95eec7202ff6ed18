// Stands in for DevExpress.XtraReports.UserDesigner: the designer opens a report in a panel that
// shows the same plain preview as the report itself; its bars, dock panels and command items are
// kept as plain components. There is no design surface: the panel offers the designer host, the
// selection and the change service over the open report only, so code that adds or binds a
// control through them changes the report.
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraBars;
using DevExpress.XtraBars.Docking;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraPrinting.Preview;
using DevExpress.XtraReports.UI;

namespace DevExpress.XtraReports.UserDesigner
{
    public enum ReportState { None, Opening, Opened, Changed, Saved, Closing }

    public class XRDesignPanel : UserControl
    {
        private readonly DocumentViewer viewer = new DocumentViewer { Dock = DockStyle.Fill };
        private readonly ServiceContainer services = new ServiceContainer();
        private XtraReport report;
        public XRDesignPanel()
        {
            Controls.Add(viewer);
            var design = new DesignServices(this);
            services.AddService(typeof(IDesignerHost), design);
            services.AddService(typeof(ISelectionService), design);
            services.AddService(typeof(IComponentChangeService), design);
        }

        public XtraReport Report => report;
        public ReportState ReportState { get; set; }
        public event EventHandler ReportStateChanged;

        /// <summary>Opens the report: builds its document and shows it.</summary>
        public void OpenReport(XtraReport value)
        {
            report = value;
            report?.CreateDocument();
            viewer.DocumentSource = report;
            ReportState = ReportState.Opened;
            ReportStateChanged?.Invoke(this, EventArgs.Empty);
        }

        public T GetService<T>() where T : class => services.GetService(typeof(T)) as T;
        public new object GetService(Type type) => services.GetService(type);
    }

    /// <summary>The designer host, selection and change service of a panel: components are made by their type, a
    /// transaction only names itself, the selection is a list and changes are announced to whoever listens.</summary>
    internal sealed class DesignServices : IDesignerHost, ISelectionService, IComponentChangeService
    {
        private readonly XRDesignPanel panel;
        private readonly Container container = new Container();
        private object[] selected = new object[0];
        internal DesignServices(XRDesignPanel panel) { this.panel = panel; }

        /// <summary>
        /// Commit and Cancel do nothing and InTransaction stays false, so a transaction groups no
        /// changes and offers no undo, unlike a real designer host.
        /// </summary>
        private sealed class Transaction : DesignerTransaction
        {
            internal Transaction(string description) : base(description) { }
            protected override void OnCommit() { }
            protected override void OnCancel() { }
        }

        public IContainer Container => container;
        public bool InTransaction => false;
        public bool Loading => false;
        public IComponent RootComponent => panel.Report;
        public string RootComponentClassName => panel.Report?.GetType().FullName ?? "";
        public string TransactionDescription => "";
        public event EventHandler Activated { add { } remove { } }
        public event EventHandler Deactivated { add { } remove { } }
        public event EventHandler LoadComplete { add { } remove { } }
        public event DesignerTransactionCloseEventHandler TransactionClosed { add { } remove { } }
        public event DesignerTransactionCloseEventHandler TransactionClosing { add { } remove { } }
        public event EventHandler TransactionOpened { add { } remove { } }
        public event EventHandler TransactionOpening { add { } remove { } }
        public void Activate() { }
        public IComponent CreateComponent(Type componentClass) => CreateComponent(componentClass, null);
        public IComponent CreateComponent(Type componentClass, string name)
        {
            var component = (IComponent)Activator.CreateInstance(componentClass);
            // Unnamed controls are named from the lowercased type name and the container's count,
            // which need not match the names the real designer generates.
            if (component is XRControl control) control.Name = name ?? componentClass.Name.ToLowerInvariant() + (container.Components.Count + 1);
            container.Add(component);
            ComponentAdded?.Invoke(this, new ComponentEventArgs(component));
            return component;
        }
        public DesignerTransaction CreateTransaction() => new Transaction("");
        public DesignerTransaction CreateTransaction(string description) => new Transaction(description);
        /// <summary>
        /// Removal is not announced, because ComponentRemoving and ComponentRemoved accept no
        /// handlers; a real designer host raises them.
        /// </summary>
        public void DestroyComponent(IComponent component) { container.Remove(component); component.Dispose(); }
        public IDesigner GetDesigner(IComponent component) => null;
        public Type GetType(string typeName) => Type.GetType(typeName);
        /// <summary>
        /// These AddService and RemoveService overloads ignore their arguments, so only the
        /// services the panel registers are ever found.
        /// </summary>
        public void AddService(Type serviceType, object serviceInstance) { }
        public void AddService(Type serviceType, object serviceInstance, bool promote) { }
        public void AddService(Type serviceType, ServiceCreatorCallback callback) { }
        public void AddService(Type serviceType, ServiceCreatorCallback callback, bool promote) { }
        public void RemoveService(Type serviceType) { }
        public void RemoveService(Type serviceType, bool promote) { }
        public object GetService(Type serviceType) => panel.GetService(serviceType);

        public object PrimarySelection => selected.Length > 0 ? selected[0] : null;
        public int SelectionCount => selected.Length;
        public event EventHandler SelectionChanged;
        public event EventHandler SelectionChanging;
        public bool GetComponentSelected(object component) => Array.IndexOf(selected, component) >= 0;
        public System.Collections.ICollection GetSelectedComponents() => selected;
        public void SetSelectedComponents(System.Collections.ICollection components) => SetSelectedComponents(components, SelectionTypes.Replace);
        /// <summary>
        /// selectionType is ignored and the given components always replace the selection, whereas
        /// the standard service adds, removes or toggles for those kinds.
        /// </summary>
        public void SetSelectedComponents(System.Collections.ICollection components, SelectionTypes selectionType)
        {
            SelectionChanging?.Invoke(this, EventArgs.Empty);
            selected = components == null ? new object[0] : components.Cast<object>().ToArray();
            SelectionChanged?.Invoke(this, EventArgs.Empty);
        }

        public event ComponentEventHandler ComponentAdded;
        public event ComponentEventHandler ComponentAdding { add { } remove { } }
        public event ComponentChangedEventHandler ComponentChanged;
        public event ComponentChangingEventHandler ComponentChanging;
        public event ComponentEventHandler ComponentRemoved { add { } remove { } }
        public event ComponentEventHandler ComponentRemoving { add { } remove { } }
        public event ComponentRenameEventHandler ComponentRename { add { } remove { } }
        public void OnComponentChanged(object component, MemberDescriptor member, object oldValue, object newValue)
        {
            panel.ReportState = ReportState.Changed;
            ComponentChanged?.Invoke(this, new ComponentChangedEventArgs(component, member, oldValue, newValue));
        }
        public void OnComponentChanging(object component, MemberDescriptor member) => ComponentChanging?.Invoke(this, new ComponentChangingEventArgs(component, member));
    }

    /// <summary>Holds the open design panel; opening a report shows it in a plain window.</summary>
    public class XRDesignMdiController : Component
    {
        public XRDesignPanel ActiveDesignPanel { get; private set; }
        public Form Form { get; set; }

        /// <summary>
        /// The stub keeps one panel and reopens it for each report, placed on Form when one is set,
        /// instead of opening tabbed designer windows.
        /// </summary>
        public void OpenReport(XtraReport report)
        {
            if (ActiveDesignPanel == null)
            {
                ActiveDesignPanel = new XRDesignPanel { Dock = DockStyle.Fill };
                if (Form != null) Form.Controls.Add(ActiveDesignPanel);
            }
            ActiveDesignPanel.OpenReport(report);
        }
    }

    /// <summary>A designer command as a bar button: it shows and raises ItemClick like any button.</summary>
    public class CommandBarItem : BarButtonItem { }
    public class CommandColorBarItem : CommandBarItem { }
    public class CommandBarCheckItem : BarCheckItem { }
    public class BarReportTabButtonsListItem : BarButtonItem { }
    public class XRBarToolbarsListItem : BarButtonItem { }
    public class BarDockPanelsListItem : BarButtonItem { }
    public class XRZoomBarEditItem : BarEditItem { }
    public class DesignBar : Bar { }

    /// <summary>The designer's bar manager: an ordinary bar manager (bars on the form, items, repository editors).</summary>
    public class XRDesignBarManager : BarManager
    {
        public XRDesignBarManager() { }
        public XRDesignBarManager(IContainer container) : base(container) { }
        public XRDesignPanel XRDesignPanel { get; set; }
    }

    /// <summary>The designer's dock manager: the root dock panels are added to the form when it is set.</summary>
    public class XRDesignDockManager : DockManager
    {
        public XRDesignDockManager() { }
        public XRDesignDockManager(IContainer container) : base(container) { }
    }

    public class DesignRepositoryItemComboBox : RepositoryItemComboBox { }
    public class RecentlyUsedItemsComboBox : RepositoryItemComboBox { }
    public class DesignControlContainer : ControlContainer { }
    public class GroupAndSortDockPanel : DockPanel { }
    public class ErrorListDockPanel : DockPanel { }
    public class ReportExplorerDockPanel : DockPanel { }
    public class FieldListDockPanel : DockPanel { }
    public class PropertyGridDockPanel : DockPanel { }
    public class ReportGalleryDockPanel : DockPanel { }
}

namespace DevExpress.XtraReports.UserDesigner.Native
{
    public class StandardReportDesigner : UserControl { }
}
