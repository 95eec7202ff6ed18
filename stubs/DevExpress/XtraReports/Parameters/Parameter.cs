// Stands in for DevExpress.XtraReports.Parameters: report parameters and their panel layout.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;

namespace DevExpress.XtraReports.Parameters
{
    public enum Orientation { Horizontal, Vertical }

    public class Parameter : Component
    {
        private Type type = typeof(string);
        public string Name { get; set; }
        public string Description { get; set; }
        public bool Visible { get; set; } = true;
        public bool AllowNull { get; set; }
        public object Value { get; set; }
        public Type Type { get => type; set => type = value ?? typeof(string); }
        /// <summary>The value as text, as the designer writes it; read back converted to Type.</summary>
        public string ValueInfo
        {
            get => Convert.ToString(Value, System.Globalization.CultureInfo.InvariantCulture);
            set => Value = string.IsNullOrEmpty(value) && type != typeof(string) ? null : Convert.ChangeType(value, Nullable.GetUnderlyingType(type) ?? type, System.Globalization.CultureInfo.InvariantCulture);
        }
    }

    public class ParameterCollection : Collection<Parameter>
    {
        public void AddRange(IEnumerable<Parameter> items) { foreach (var i in items) Add(i); }
        public Parameter this[string name] => this.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
    }

    public class ParameterPanelLayoutItem
    {
        public Orientation Orientation { get; set; }
    }

    public class ParameterLayoutItem : ParameterPanelLayoutItem
    {
        public ParameterLayoutItem(Parameter parameter, Orientation orientation = Orientation.Horizontal) { Parameter = parameter; Orientation = orientation; }
        public Parameter Parameter { get; }
    }

    public class ParameterPanelLayoutItemCollection : Collection<ParameterPanelLayoutItem>
    {
        public void AddRange(IEnumerable<ParameterPanelLayoutItem> items) { foreach (var i in items) Add(i); }
    }
}
