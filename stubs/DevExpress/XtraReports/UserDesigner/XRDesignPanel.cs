// Stands in for DevExpress.XtraReports.UserDesigner: the designer opens a report in a panel that
// shows the same plain preview as the report itself; its bars, dock panels and command items are
// kept as plain components (there is no design surface, so no designer services are offered).
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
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
        public XRDesignPanel() { Controls.Add(viewer); }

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

    /// <summary>Holds the open design panel; opening a report shows it in a plain window.</summary>
    public class XRDesignMdiController : Component
    {
        public XRDesignPanel ActiveDesignPanel { get; private set; }
        public Form Form { get; set; }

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
