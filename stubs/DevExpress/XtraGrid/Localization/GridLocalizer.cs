// Stands in for DevExpress DevExpress.XtraGrid.Localization (and the tree list's): the active localizers and their string ids.
using System.Collections.Generic;
using DevExpress.Utils.Localization;

namespace DevExpress.XtraGrid.Localization
{
    public enum GridStringId { GridGroupPanelText, FindControlFindButton, FindControlClearButton, FindNullPrompt, MenuColumnSortAscending, MenuColumnSortDescending, MenuColumnColumnCustomization }

    public class GridLocalizer : XtraLocalizer<GridStringId>
    {
        static GridLocalizer active = new GridLocalizer();
        public static GridLocalizer Active { get => active; set => active = value ?? new GridLocalizer(); }
        public override string GetLocalizedString(GridStringId id) => DefaultTexts.Get(id.ToString());
    }

    /// <summary>English texts of the ids the project reads.</summary>
    static class DefaultTexts
    {
        static readonly Dictionary<string, string> texts = new Dictionary<string, string>
        {
            { "GridGroupPanelText", "Drag a column header here to group by that column" },
            { "FindControlFindButton", "Find" }, { "FindControlClearButton", "Clear" }, { "FindNullPrompt", "Enter text to search..." },
            { "MenuColumnSortAscending", "Sort Ascending" }, { "MenuColumnSortDescending", "Sort Descending" }, { "MenuColumnColumnCustomization", "Column Chooser" },
            { "GrandTotal", "Grand Total" }, { "TotalFormat", "{0} Total" }, { "RowArea", "Row Area" }, { "ColumnArea", "Column Area" },
            { "FilterArea", "Filter Area" }, { "DataArea", "Data Area" }, { "DataFieldCaption", "Data" },
        };
        internal static string Get(string id) => texts.TryGetValue(id, out var t) ? t : id;
    }
}

namespace DevExpress.XtraTreeList.Localization
{
    public enum TreeListStringId { MenuColumnColumnCustomization, MenuColumnSortAscending, MenuColumnSortDescending, MenuColumnBestFit }
}
