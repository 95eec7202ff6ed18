// Stands in for DevExpress.Utils.Html.DxHtmlElement: an element tree read from an HTML template, whose classes can be searched and styles set.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace DevExpress.Utils.Html
{
    public class DxHtmlElement
    {
        public DxHtmlElement(string tagName) { TagName = tagName ?? ""; }
        public string TagName { get; }
        public string ClassName { get; set; } = "";
        public string Id { get; set; } = "";
        public string InnerText { get; set; } = "";
        public DxHtmlElement ParentElement { get; private set; }
        public IList<DxHtmlElement> Children { get; } = new List<DxHtmlElement>();
        public DxHtmlStyle Style { get; } = new DxHtmlStyle();

        public void AppendChild(DxHtmlElement child) { child.ParentElement = this; Children.Add(child); }

        public IEnumerable<DxHtmlElement> Descendants()
        {
            foreach (var c in Children) { yield return c; foreach (var d in c.Descendants()) yield return d; }
        }
        public DxHtmlElement[] FindElementsByClass(string className) =>
            new[] { this }.Concat(Descendants()).Where(e => e.ClassName.Split(' ').Contains(className)).ToArray();

        private static readonly Regex Tag = new Regex(@"<(/?)([A-Za-z][\w-]*)([^>]*?)(/?)>|([^<]+)", RegexOptions.Compiled);
        private static readonly Regex Attr = new Regex(@"([\w-]+)\s*=\s*(?:""([^""]*)""|'([^']*)')", RegexOptions.Compiled);
        private static readonly HashSet<string> Void = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { "img", "br", "hr", "input", "meta", "link" };

        /// <summary>Reads a template into an element tree under a root element.</summary>
        public static DxHtmlElement Parse(string html)
        {
            var root = new DxHtmlElement("root");
            var current = root;
            foreach (Match m in Tag.Matches(html ?? ""))
            {
                if (m.Groups[5].Success) { var t = m.Groups[5].Value.Trim(); if (t.Length > 0) current.InnerText += t; continue; }
                if (m.Groups[1].Value == "/") { if (current.ParentElement != null) current = current.ParentElement; continue; }
                var e = new DxHtmlElement(m.Groups[2].Value);
                foreach (Match a in Attr.Matches(m.Groups[3].Value))
                {
                    var v = a.Groups[2].Success ? a.Groups[2].Value : a.Groups[3].Value;
                    if (a.Groups[1].Value == "class") e.ClassName = v; else if (a.Groups[1].Value == "id") e.Id = v;
                }
                current.AppendChild(e);
                if (m.Groups[4].Value != "/" && !Void.Contains(e.TagName)) current = e;
            }
            return root;
        }
    }

    public class DxHtmlStyle
    {
        private readonly Dictionary<string, string> properties = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// This stub only stores the value and nothing is redrawn; in DevExpress, a style set on an
        /// element shows in the rendered template.
        /// </summary>
        public void SetProperty(string name, string value) => properties[name] = value;
        public string GetProperty(string name) => properties.TryGetValue(name, out var v) ? v : null;
        public void SetBackgroundColor(string color) => SetProperty("background-color", color);
        public void SetForeColor(string color) => SetProperty("color", color);
    }
}
