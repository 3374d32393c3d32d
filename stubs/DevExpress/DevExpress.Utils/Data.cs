// Stand-in for DevExpress DevExpress.Data (unbound data, sort order, summaries, selection events).
using System;
using System.Collections;
using System.ComponentModel;

namespace DevExpress.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
    public enum CustomSummaryProcess { Start, Calculate, Finalize }
    public enum CollectionChangeActionEx { Add = 1, Remove = 2, Refresh = 3 }

    /// <summary>A data source that holds only a row count; cell values come from the consumer's unbound-data events.</summary>
    public class UnboundSource : Component, IList
    {
        int count;
        public UnboundSource() { }
        public UnboundSource(IContainer container) { container?.Add(this); }
        public event ListChangedEventHandler ListChanged;
        public int RowCount => count;
        public void SetRowCount(int rowCount)
        {
            if (rowCount < 0) throw new ArgumentOutOfRangeException(nameof(rowCount));
            count = rowCount;
            ListChanged?.Invoke(this, new ListChangedEventArgs(ListChangedType.Reset, -1));
        }
        public void Clear() { SetRowCount(0); }
        public object this[int index] { get { if (index < 0 || index >= count) throw new ArgumentOutOfRangeException(nameof(index)); return index; } set { throw new NotSupportedException(); } }
        public int Count => count;
        public bool IsReadOnly => true;
        public bool IsFixedSize => true;
        public object SyncRoot => this;
        public bool IsSynchronized => false;
        public int Add(object value) { throw new NotSupportedException(); }
        public bool Contains(object value) { return value is int i && i >= 0 && i < count; }
        public int IndexOf(object value) { return Contains(value) ? (int)value : -1; }
        public void Insert(int index, object value) { throw new NotSupportedException(); }
        public void Remove(object value) { throw new NotSupportedException(); }
        public void RemoveAt(int index) { throw new NotSupportedException(); }
        public void CopyTo(Array array, int index) { for (int i = 0; i < count; i++) array.SetValue(i, index + i); }
        public IEnumerator GetEnumerator() { for (int i = 0; i < count; i++) yield return i; }
    }

    public class SelectionChangedEventArgs : EventArgs
    {
        public SelectionChangedEventArgs() : this(CollectionChangeAction.Refresh, -1) { }
        public SelectionChangedEventArgs(CollectionChangeAction action, int controllerRow) { Action = action; ControllerRow = controllerRow; }
        public CollectionChangeAction Action { get; }
        public int ControllerRow { get; }
    }
    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);

    public class CustomSummaryEventArgs : EventArgs
    {
        public CustomSummaryEventArgs() { }
        public CustomSummaryEventArgs(int rowHandle, object fieldValue, CustomSummaryProcess process, object item) { RowHandle = rowHandle; FieldValue = fieldValue; SummaryProcess = process; Item = item; }
        public int RowHandle { get; }
        public object FieldValue { get; }
        public CustomSummaryProcess SummaryProcess { get; }
        public object Item { get; }
        public object TotalValue { get; set; }
        public bool TotalValueReady { get; set; }
        /// <summary>
        /// IsTotalSummary is always true and IsGroupSummary always false in this stub, whereas in
        /// DevExpress they tell whether a total or a group summary is being calculated.
        /// </summary>
        public bool IsTotalSummary => true;
        public bool IsGroupSummary => false;
    }
    public delegate void CustomSummaryEventHandler(object sender, CustomSummaryEventArgs e);
}

namespace DevExpress.Data.Mask
{
    /// <summary>Checks text against a .NET numeric format mask (digits, one separator, optional sign).</summary>
    public class NumericMaskManager
    {
        public NumericMaskManager(string formatString, System.Globalization.CultureInfo culture, bool allowNull) { FormatString = formatString; Culture = culture; AllowNull = allowNull; }
        public string FormatString { get; }
        public System.Globalization.CultureInfo Culture { get; }
        public bool AllowNull { get; }
        public bool IsValid(string text)
        {
            if (string.IsNullOrEmpty(text)) return AllowNull;
            // FormatString is ignored here, so any text that decimal.TryParse accepts under
            // NumberStyles.Number passes; a DevExpress numeric mask also enforces the digit and
            // decimal-place limits of its format.
            return decimal.TryParse(text, System.Globalization.NumberStyles.Number, Culture ?? System.Globalization.CultureInfo.CurrentCulture, out _);
        }
    }
}
