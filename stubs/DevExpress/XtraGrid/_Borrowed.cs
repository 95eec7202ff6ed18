// Stands in for DevExpress DevExpress.Utils, .Utils.Localization and .Utils.Html (borrowed by the grid stand-in until the
// editors stand-in provides these; delete on merge).
using System;

namespace DevExpress.Utils
{
    public class LayoutAllowEventArgs : EventArgs
    {
        public LayoutAllowEventArgs(string previousVersion) { PreviousVersion = previousVersion; }
        public string PreviousVersion { get; }
        public bool Allow { get; set; } = true;
    }
    public delegate void LayoutAllowEventHandler(object sender, LayoutAllowEventArgs e);
}

namespace DevExpress.Utils.Localization
{
    /// <summary>Base of the localizers: maps an id to its display text.</summary>
    public abstract class XtraLocalizer<T> where T : struct
    {
        public virtual string GetLocalizedString(T id) => DevExpress.XtraGrid.Localization.DefaultTexts.Get(id.ToString());
        public virtual string Language => "English";
    }
}

namespace DevExpress.Utils.Html
{
    public class HtmlTemplate
    {
        public HtmlTemplate() { }
        public HtmlTemplate(string template, string styles) { Template = template; Styles = styles; }
        public string Name { get; set; } = "";
        public string Template { get; set; } = "";
        public string Styles { get; set; } = "";
    }
}
