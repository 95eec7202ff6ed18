// Stands in for DevExpress DevExpress.Data: column sort order, unbound column types, summary kinds and events.
using System;
using System.ComponentModel;

namespace DevExpress.Data
{
    /// <summary>
    /// Enum and event-argument types; UnboundTypes maps CLR types to unbound column kinds and back,
    /// so a round trip turns long or short into int and double or float into decimal.
    /// </summary>
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
    public enum CustomSummaryProcess { Start, Calculate, Finalize }

    static class UnboundTypes
    {
        internal static UnboundColumnType FromType(Type t) =>
            t == typeof(int) || t == typeof(long) || t == typeof(short) ? UnboundColumnType.Integer
            : t == typeof(decimal) || t == typeof(double) || t == typeof(float) ? UnboundColumnType.Decimal
            : t == typeof(DateTime) ? UnboundColumnType.DateTime : t == typeof(string) ? UnboundColumnType.String
            : t == typeof(bool) ? UnboundColumnType.Boolean : UnboundColumnType.Object;
        internal static Type ToType(UnboundColumnType t)
        {
            switch (t)
            {
                case UnboundColumnType.Integer: return typeof(int);
                case UnboundColumnType.Decimal: return typeof(decimal);
                case UnboundColumnType.DateTime: return typeof(DateTime);
                case UnboundColumnType.String: return typeof(string);
                case UnboundColumnType.Boolean: return typeof(bool);
                default: return typeof(object);
            }
        }
    }

    /// <summary>
    /// Unlike the DevExpress class, this one has no GroupRowHandle or TotalValueReady property.
    /// </summary>
    public class CustomSummaryEventArgs : EventArgs
    {
        public CustomSummaryEventArgs(int rowHandle, object fieldValue, object item, CustomSummaryProcess process, bool isTotal)
        { RowHandle = rowHandle; FieldValue = fieldValue; Item = item; SummaryProcess = process; IsTotalSummary = isTotal; }
        public int RowHandle { get; }
        public object FieldValue { get; }
        public object Item { get; }
        public CustomSummaryProcess SummaryProcess { get; }
        public bool IsTotalSummary { get; }
        public object TotalValue { get; set; }
    }
    public delegate void CustomSummaryEventHandler(object sender, CustomSummaryEventArgs e);

    public class SelectionChangedEventArgs : EventArgs
    {
        public SelectionChangedEventArgs() : this(CollectionChangeAction.Refresh, int.MinValue) { }
        public SelectionChangedEventArgs(CollectionChangeAction action, int controllerRow) { Action = action; ControllerRow = controllerRow; }
        public CollectionChangeAction Action { get; }
        public int ControllerRow { get; }
    }
    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);
}
