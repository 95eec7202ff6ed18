// Stands in for DevExpress.Utils.Html.HtmlTemplate: an HTML template and its CSS, kept as given.
namespace DevExpress.Utils.Html
{
    public class HtmlTemplate
    {
        public HtmlTemplate() { }
        public HtmlTemplate(string template, string styles) { Template = template; Styles = styles; }
        public string Template { get; set; } = "";
        public string Styles { get; set; } = "";
        public string Name { get; set; }
        public void Assign(HtmlTemplate other) { if (other == null) return; Template = other.Template; Styles = other.Styles; }
    }

    public class HtmlTemplateCollection : System.Collections.ObjectModel.Collection<HtmlTemplate>
    {
        public void AddRange(HtmlTemplate[] templates) { foreach (var t in templates) Add(t); }
        public HtmlTemplate this[string name] { get { foreach (var t in this) if (t.Name == name) return t; return null; } }
    }
}
