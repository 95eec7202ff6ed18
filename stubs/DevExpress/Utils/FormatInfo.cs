// Stands in for DevExpress.Utils.FormatInfo: a format type and string applied to values for display.
using System;

namespace DevExpress.Utils
{
    public class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";
        public IFormatProvider Format { get; set; }
        public bool IsEmpty => string.IsNullOrEmpty(FormatString) && FormatType == FormatType.None;

        public string GetDisplayText(object value)
        {
            if (value == null || value is DBNull) return "";
            if (string.IsNullOrEmpty(FormatString) || FormatType == FormatType.None) return Convert.ToString(value);
            try
            {
                return FormatString.Contains("{") ? string.Format(Format, FormatString, value)
                    : value is IFormattable f ? f.ToString(FormatString, Format) : Convert.ToString(value);
            }
            catch (FormatException) { return Convert.ToString(value); }
        }

        public void Assign(FormatInfo info) { FormatType = info.FormatType; FormatString = info.FormatString; Format = info.Format; }
        public void Reset() { FormatType = FormatType.None; FormatString = ""; Format = null; }
    }
}
