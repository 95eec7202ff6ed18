// Stands in for DevExpress.XtraReports.UserDesigner: the designer opens a report in a panel that
// shows the same plain preview as the report itself; its bars, dock panels and command items are
// kept as plain components (there is no design surface, so no designer services are offered).
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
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

    public class CommandBarItem : Component
    {
        public string Caption { get; set; }
        public bool Enabled { get; set; } = true;
    }

    public class CommandColorBarItem : CommandBarItem { }
    public class CommandBarCheckItem : CommandBarItem { public bool Checked { get; set; } }
    public class BarReportTabButtonsListItem : CommandBarItem { }
    public class XRBarToolbarsListItem : CommandBarItem { }
    public class BarDockPanelsListItem : CommandBarItem { }
    public class XRZoomBarEditItem : CommandBarItem { }
    public class DesignBar : Component { public string BarName { get; set; } public string Text { get; set; } }
    public class XRDesignBarManager : Component { public XRDesignPanel XRDesignPanel { get; set; } }
    public class XRDesignDockManager : Component { }
    public class DesignRepositoryItemComboBox : Component { }
    public class RecentlyUsedItemsComboBox : Component { }
    public class DesignControlContainer : Panel { }
    public class GroupAndSortDockPanel : Panel { }
    public class ErrorListDockPanel : Panel { }
    public class ReportExplorerDockPanel : Panel { }
    public class FieldListDockPanel : Panel { }
    public class PropertyGridDockPanel : Panel { }
    public class ReportGalleryDockPanel : Panel { }
}

namespace DevExpress.XtraReports.UserDesigner.Native
{
    public class StandardReportDesigner : UserControl { }
}
