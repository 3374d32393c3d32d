// Stand-in for DevExpress DevExpress.Export and DevExpress.Export.Xl (data-aware export events and cell addresses).
using System;
using System.Collections.Generic;
using System.Drawing;

namespace DevExpress.Export
{
    public enum SheetAreaType { Header, DataArea, GroupHeader, GroupFooter, TotalFooter }
    public enum ExportType { Default, DataAware, WYSIWYG }
    public enum GroupState { Default, ExpandAll, CollapseAll }
    public enum LayoutMode { Standard, Table }
    public enum PasteMode { Default, Update, Append, None }
    public enum ClipboardMode { Default, PlainText, Formatted }

    /// <summary>Formatting of an exported cell or column.</summary>
    public class XlFormattingObject
    {
        public Xl.XlNumberFormat NumberFormat { get; set; }
        public string FormatString { get; set; }
        public Font Font { get; set; }
        public Color BackColor { get; set; }
    }

    public class DocumentColumn
    {
        public int Index { get; set; }
        public string FieldName { get; set; }
        public XlFormattingObject Formatting { get; } = new XlFormattingObject();
    }

    /// <summary>Lets an export handler merge cells and place pictures in the sheet being written.</summary>
    public interface IExportContext
    {
        void MergeCells(Xl.XlCellRange range);
        void InsertImage(Image image, Xl.XlCellRange range);
    }

    public class CustomizeDocumentColumnEventArgs : EventArgs
    {
        public string ColumnFieldName { get; set; }
        public DocumentColumn DocumentColumn { get; set; }
    }

    public class CustomizeCellEventArgs : EventArgs
    {
        public SheetAreaType AreaType { get; set; }
        public string ColumnFieldName { get; set; }
        public int DataSourceRowIndex { get; set; }
        public int RowHandle { get; set; }
        public object Value { get; set; }
        public XlFormattingObject Formatting { get; set; } = new XlFormattingObject();
        public bool Handled { get; set; }
    }

    public class AfterAddRowEventArgs : EventArgs
    {
        public int DataSourceRowIndex { get; set; }
        public int RowHandle { get; set; }
        public int DocumentRow { get; set; }
        public IExportContext ExportContext { get; set; }
    }

    public delegate void CustomizeDocumentColumnEventHandler(CustomizeDocumentColumnEventArgs e);
    public delegate void CustomizeCellEventHandler(CustomizeCellEventArgs e);
    public delegate void AfterAddRowEventHandler(AfterAddRowEventArgs e);
}

namespace DevExpress.Export.Xl
{
    [Flags] public enum XlIgnoreErrors { None = 0, NumberStoredAsText = 1, Formula = 2, EvaluationError = 4 }

    /// <summary>An Excel number format; a plain format string converts to it.</summary>
    public class XlNumberFormat
    {
        public XlNumberFormat(string formatCode) { FormatCode = formatCode ?? "General"; }
        public string FormatCode { get; }
        public static implicit operator XlNumberFormat(string formatCode) => formatCode == null ? null : new XlNumberFormat(formatCode);
        public static implicit operator string(XlNumberFormat f) => f?.FormatCode;
        public override string ToString() => FormatCode;
    }

    public struct XlCellPosition
    {
        public XlCellPosition(int column, int row) { Column = column; Row = row; }
        public int Column { get; }
        public int Row { get; }
    }

    public class XlCellRange
    {
        public XlCellRange(XlCellPosition topLeft) : this(topLeft, topLeft) { }
        public XlCellRange(XlCellPosition topLeft, XlCellPosition bottomRight) { TopLeft = topLeft; BottomRight = bottomRight; }
        public XlCellPosition TopLeft { get; }
        public XlCellPosition BottomRight { get; }
    }
}
