// Stands in for DevExpress.XtraEditors.Mask: the mask settings an editor keeps.
using System.Collections.Generic;
using System.Globalization;

namespace DevExpress.XtraEditors.Mask
{
    public enum MaskType { None, DateTime, DateTimeAdvancingCaret, Numeric, RegEx, Regular, Simple, Custom, TimeSpan, TimeSpanAdvancingCaret, DateOnly, TimeOnly }
    public enum AutoCompleteType { Default, None, Strong, Optimistic }

    public class MaskProperties
    {
        public MaskType MaskType { get; set; }
        public string EditMask { get; set; } = "";
        public bool UseMaskAsDisplayFormat { get; set; }
        public CultureInfo Culture { get; set; }
        public bool IgnoreMaskBlank { get; set; } = true;
        public char PlaceHolder { get; set; } = '_';
        public bool BeepOnError { get; set; }
        public AutoCompleteType AutoComplete { get; set; }
        /// <summary>
        /// Copies only MaskType, EditMask, UseMaskAsDisplayFormat and Culture, leaving
        /// IgnoreMaskBlank, PlaceHolder, BeepOnError and AutoComplete as they were, unlike
        /// DevExpress, which copies all the mask settings.
        /// </summary>
        public void Assign(MaskProperties m) { MaskType = m.MaskType; EditMask = m.EditMask; UseMaskAsDisplayFormat = m.UseMaskAsDisplayFormat; Culture = m.Culture; }
    }

    /// <summary>Named mask settings, kept as given.</summary>
    public class MaskSettings
    {
        private readonly Dictionary<string, object> values = new Dictionary<string, object>();
        public string MaskManagerType { get; set; }
        public void Set(string name, object value) => values[name] = value;
        public T Get<T>(string name) => values.TryGetValue(name, out var v) && v is T t ? t : default(T);
        public object this[string name] => values.TryGetValue(name, out var v) ? v : null;
        public void Configure<T>() { MaskManagerType = typeof(T).Name; }
    }
}
