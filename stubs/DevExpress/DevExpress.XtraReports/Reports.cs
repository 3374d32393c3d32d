// Stand-in for DevExpress DevExpress.XtraReports.UI (report, bands, labels, tables, pictures, bindings).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrinting.Native;
using DevExpress.XtraPrinting.Preview;

namespace DevExpress.XtraReports.UI
{
    /// <summary>
    /// Imitates the report object model. Controls nest through collections that set each child's
    /// parent, and tables work out their rows and cells from their child controls. Bands hang off a
    /// report, and XtraReport.CreateDocument runs ReportLayout once, then runs it again when
    /// page-info controls need the page count, before filling the printing system's page list.
    /// PaperSizes turns paper kinds into report units using the report's Dpi. Each export method
    /// builds the document first if it has no pages, then hands it to DocumentWriter.
    /// </summary>
    public enum ReportUnit { HundredthsOfAnInch, TenthsOfAMillimeter, Pixels }
    public static class ReportUnitExtensions
    {
        public static float ToDpi(this ReportUnit unit) => unit == ReportUnit.TenthsOfAMillimeter ? 254f : unit == ReportUnit.Pixels ? 96f : 100f;
    }
    public enum TextFitMode { None, GrowOnly, ShrinkOnly, ShrinkAndGrow }
    public enum PageBreak { None, BeforeBand, BeforeBandExceptFirstEntry, AfterBand, AfterBandExceptLastEntry }
    public enum PrintOnPages { AllPages, NotWithReportHeader, NotWithReportFooter, NotWithReportHeaderAndReportFooter }
    public enum PageInfo { None, Number, NumberOfTotal, RomLowNumber, RomHiNumber, DateTime, UserName, Total }
    public enum BandKind { TopMargin, ReportHeader, PageHeader, GroupHeader, Detail, DetailReport, GroupFooter, ReportFooter, PageFooter, BottomMargin, SubBand }

    public class StylePriority
    {
        public bool UseFont { get; set; } = true;
        public bool UseForeColor { get; set; } = true;
        public bool UseBackColor { get; set; } = true;
        public bool UseBorders { get; set; } = true;
        public bool UseBorderColor { get; set; } = true;
        public bool UseBorderWidth { get; set; } = true;
        public bool UseTextAlignment { get; set; } = true;
        public bool UsePadding { get; set; } = true;
    }

    /// <summary>Binds a control property to a member of the report's data source.</summary>
    public class XRBinding
    {
        public XRBinding(string propertyName, object dataSource, string dataMember) { PropertyName = propertyName; DataSource = dataSource; DataMember = dataMember; }
        public XRBinding(string propertyName, object dataSource, string dataMember, string formatString) : this(propertyName, dataSource, dataMember) { FormatString = formatString; }
        public string PropertyName { get; }
        public object DataSource { get; }
        public string DataMember { get; }
        public string FormatString { get; set; }
    }
    public class XRBindingCollection : List<XRBinding>
    {
        public void Add(string propertyName, object dataSource, string dataMember) => Add(new XRBinding(propertyName, dataSource, dataMember));
    }

    /// <summary>Sets a control property from an expression over the current data row when the event named fires.</summary>
    public class ExpressionBinding
    {
        public ExpressionBinding(string propertyName, string expression) : this("BeforePrint", propertyName, expression) { }
        public ExpressionBinding(string eventName, string propertyName, string expression) { EventName = eventName; PropertyName = propertyName; Expression = expression; }
        public string EventName { get; set; }
        public string PropertyName { get; set; }
        public string Expression { get; set; }
    }
    public class ExpressionBindingCollection : List<ExpressionBinding> { }

    public class XRControlCollection : Collection<XRControl>
    {
        readonly XRControl owner;
        public XRControlCollection(XRControl owner) { this.owner = owner; }
        public void AddRange(XRControl[] controls) { foreach (var c in controls) Add(c); }
        public XRControl this[string name] => this.FirstOrDefault(c => c.Name == name);
        protected override void InsertItem(int index, XRControl item) { item.Parent?.Controls.Remove(item); item.parent = owner; base.InsertItem(index, item); }
        protected override void RemoveItem(int index) { this[index].parent = null; base.RemoveItem(index); }
    }

    /// <summary>A report element with a position and size in report units, drawn by the layout in Native.ReportLayout.</summary>
    public class XRControl : Component, IEnumerable
    {
        internal XRControl parent;
        Font font;
        PointF location;
        SizeF size;
        string name;
        public XRControl() { Controls = new XRControlCollection(this); size = DefaultSizeF; }
        protected virtual SizeF DefaultSizeF => new SizeF(100f, 23f);
        public string Name { get => name ?? Site?.Name ?? ""; set => name = value; }
        public virtual string Text { get; set; } = "";
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
        public XRControlCollection Controls { get; }
        public XRControl Parent => parent;
        public XtraReport Report { get { XRControl c = this; while (c != null && !(c is XtraReport)) c = c.parent; return (XtraReport)c; } }
        public virtual XtraReport RootReport => Report;
        public Font Font { get => font ?? parent?.Font ?? XtraReport.DefaultFont; set => font = value; }
        /// <summary>The font in effect: the control's own, else its parent's.</summary>
        public Font GetEffectiveFont() => Font;
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BackColor { get; set; } = Color.Empty;
        public Color BorderColor { get; set; } = Color.Empty;
        public float BorderWidth { get; set; } = 1f;
        public BorderSide Borders { get; set; } = BorderSide.None;
        public PaddingInfo Padding { get; set; } = new PaddingInfo(2, 2, 0, 0, 100f);
        public TextAlignment TextAlignment { get; set; } = TextAlignment.TopLeft;
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public bool KeepTogether { get; set; }
        public bool WordWrap { get; set; } = true;
        public bool Multiline { get; set; }
        public StringTrimming TextTrimming { get; set; } = StringTrimming.Character;
        public StylePriority StylePriority { get; } = new StylePriority();
        public XRBindingCollection DataBindings { get; } = new XRBindingCollection();
        public ExpressionBindingCollection ExpressionBindings { get; } = new ExpressionBindingCollection();
        public PointFloat LocationFloat { get => new PointFloat(location.X, location.Y); set => location = new PointF(value.X, value.Y); }
        public PointF LocationF { get => location; set => location = value; }
        public virtual SizeF SizeF { get => size; set => size = value; }
        public virtual float WidthF { get => SizeF.Width; set => SizeF = new SizeF(value, SizeF.Height); }
        public virtual float HeightF { get => SizeF.Height; set => SizeF = new SizeF(SizeF.Width, value); }
        public float LeftF { get => location.X; set => location.X = value; }
        public float TopF { get => location.Y; set => location.Y = value; }
        public float RightF => LeftF + WidthF;
        public float BottomF => TopF + HeightF;
        public RectangleF BoundsF { get => new RectangleF(location, SizeF); set { location = value.Location; SizeF = value.Size; } }
        public float Dpi => Report?.Dpi ?? 100f;
        public event PrintEventHandler BeforePrint;
        public event EventHandler AfterPrint;
        internal void OnBeforePrint(PrintEventArgs e) => BeforePrint?.Invoke(this, e);
        internal void OnAfterPrint() => AfterPrint?.Invoke(this, EventArgs.Empty);
        public IEnumerator GetEnumerator() => Controls.GetEnumerator();
        int initLock;
        protected bool Initializing => initLock > 0;
        public virtual void BeginInit() => initLock++;
        public virtual void EndInit() { if (initLock > 0 && --initLock == 0) OnLayoutResumed(); }
        /// <summary>Runs when initialization or a layout suspension ends.</summary>
        protected virtual void OnLayoutResumed() { if (parent is XRControl p && p.initLock == 0) p.OnLayoutResumed(); }
        public Color EffectiveBackColor => BackColor.IsEmpty ? (parent is Band || parent == null ? Color.Empty : parent.EffectiveBackColor) : BackColor;
        public Color EffectiveForeColor => !ForeColor.IsEmpty ? ForeColor : parent?.EffectiveForeColor ?? Color.Black;
    }

    /// <summary>A control that shows text (labels and table cells).</summary>
    public class XRFieldEmbeddableControl : XRControl
    {
        public string TextFormatString { get; set; }
        public string XlsxFormatString { get; set; }
        public TextFitMode TextFitMode { get; set; }
        public object Value { get; set; }
    }

    public class XRLabel : XRFieldEmbeddableControl
    {
        /// <summary>
        /// Labels here start with CanGrow false, whereas in DevExpress a label's CanGrow defaults
        /// to true.
        /// </summary>
        public XRLabel() { CanGrow = false; }
        public bool AutoWidth { get; set; }
    }

    public class XRPanel : XRControl { }

    /// <summary>Page number, page count, date or user name; its text is set when the page is laid out.</summary>
    public class XRPageInfo : XRFieldEmbeddableControl
    {
        public PageInfo PageInfo { get; set; } = PageInfo.NumberOfTotal;
        public int StartPageNumber { get; set; } = 1;
        internal string Compose(int page, int total)
        {
            object a;
            switch (PageInfo)
            {
                case PageInfo.Number: a = page + StartPageNumber - 1; break;
                case PageInfo.Total: a = total; break;
                case PageInfo.DateTime: a = DateTime.Now; break;
                case PageInfo.UserName: a = Environment.UserName; break;
                // RomLowNumber and RomHiNumber land here and print an ordinary arabic page number,
                // whereas DevExpress prints them as lower- and upper-case Roman numerals.
                default: a = page + StartPageNumber - 1; break;
            }
            string fmt = string.IsNullOrEmpty(TextFormatString) ? (PageInfo == PageInfo.NumberOfTotal ? "{0} / {1}" : "{0}") : TextFormatString;
            return string.Format(fmt, a, total);
        }
    }

    public class XRPictureBox : XRControl
    {
        public Image Image { get; set; }
        public DevExpress.XtraPrinting.Drawing.ImageSource ImageSource { get => Image == null ? null : new DevExpress.XtraPrinting.Drawing.ImageSource(Image); set => Image = value?.Image; }
        public ImageSizeMode Sizing { get; set; }
        public bool UseImageResolution { get; set; }
        public bool CanPublish { get; set; } = true;
        public DevExpress.XtraPrinting.ImageAlignment ImageAlignment { get; set; }
    }

    /// <summary>Hosts a WinForms control; its picture is taken when the report is laid out.</summary>
    public class WinControlContainer : XRControl
    {
        Control winControl;
        /// <summary>The hosted control; the container takes its size (screen pixels in report units).</summary>
        public Control WinControl
        {
            get => winControl;
            set { winControl = value; if (value != null) { float k = (RootReport?.Dpi ?? 100f) / 96f; SizeF = new SizeF(value.Width * k, value.Height * k); } }
        }
        public WinControlDrawMethod DrawMethod { get; set; }
        public WinControlPrintMode PrintMode { get; set; }
    }
    public enum WinControlDrawMethod { UseWMPaint, UseWMPrint, UseWMPaintRecursive, UseWMPrintRecursive }
    public enum WinControlPrintMode { Default, AsImage, AsBricks }

    public class XRTableCell : XRLabel
    {
        public XRTableCell() { CanGrow = true; }
        public XRTableRow Row => Parent as XRTableRow;
        public int Index => Row?.Cells.IndexOf(this) ?? -1;
        public int RowSpan { get; set; } = 1;
        internal bool widthSet;
        public override SizeF SizeF { get => base.SizeF; set { if (Math.Abs(value.Width - base.SizeF.Width) > 0.001) widthSet = true; base.SizeF = value; } }
    }

    public class XRTableCellCollection : IEnumerable<XRTableCell>
    {
        readonly XRTableRow row;
        internal XRTableCellCollection(XRTableRow row) { this.row = row; }
        IEnumerable<XRTableCell> Items => row.Controls.OfType<XRTableCell>();
        public int Count => Items.Count();
        public XRTableCell this[int index] => Items.ElementAt(index);
        public XRTableCell this[string name] => Items.FirstOrDefault(c => c.Name == name);
        public void Add(XRTableCell cell) => row.Controls.Add(cell);
        public void AddRange(XRTableCell[] cells) { foreach (var c in cells) Add(c); }
        /// <summary>Cells given as controls (each must be a table cell).</summary>
        public void AddRange(XRControl[] cells) { foreach (var c in cells) Add((XRTableCell)c); }
        public void Insert(int index, XRTableCell cell) => row.Controls.Insert(index, cell);
        public void Remove(XRTableCell cell) => row.Controls.Remove(cell);
        public int IndexOf(XRTableCell cell) => Items.ToList().IndexOf(cell);
        public XRTableCell FirstCell => Items.FirstOrDefault();
        public XRTableCell LastCell => Items.LastOrDefault();
        public IEnumerator<XRTableCell> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class XRTableRow : XRControl
    {
        public XRTableRow() { Cells = new XRTableCellCollection(this); }
        public XRTableCellCollection Cells { get; }
        public XRTable Table => Parent as XRTable;
        public int Index => Table?.Rows.IndexOf(this) ?? -1;
        public override float WidthF { get => Table?.WidthF ?? base.WidthF; set => base.WidthF = value; }
    }

    public class XRTableRowCollection : IEnumerable<XRTableRow>
    {
        readonly XRTable table;
        internal XRTableRowCollection(XRTable table) { this.table = table; }
        IEnumerable<XRTableRow> Items => table.Controls.OfType<XRTableRow>();
        public int Count => Items.Count();
        public XRTableRow this[int index] => Items.ElementAt(index);
        public void Add(XRTableRow row) => table.Controls.Add(row);
        public void AddRange(XRTableRow[] rows) { foreach (var r in rows) Add(r); }
        /// <summary>Rows given as controls (each must be a table row).</summary>
        public void AddRange(XRControl[] rows) { foreach (var r in rows) Add((XRTableRow)r); }
        public void Insert(int index, XRTableRow row) => table.Controls.Insert(index, row);
        public void Remove(XRTableRow row) => table.Controls.Remove(row);
        public int IndexOf(XRTableRow row) => Items.ToList().IndexOf(row);
        public XRTableRow FirstRow => Items.FirstOrDefault();
        public XRTableRow LastRow => Items.LastOrDefault();
        public IEnumerator<XRTableRow> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class XRTable : XRControl
    {
        public XRTable() { Rows = new XRTableRowCollection(this); CanGrow = true; }
        internal bool widthSet;
        public override SizeF SizeF { get => widthSet || Rows.Count == 0 ? base.SizeF : new SizeF(Rows.Max(r => r.Cells.Sum(c => c.WidthF)), base.SizeF.Height); set { if (Math.Abs(value.Width - base.SizeF.Width) > 0.001) widthSet = true; base.SizeF = value; } }
        public XRTableRowCollection Rows { get; }
        public void SuspendLayout() => BeginInit();
        public void ResumeLayout() => EndInit();
        /// <summary>Cell widths that add up to more than the table are scaled down to fit it.</summary>
        protected override void OnLayoutResumed()
        {
            if (!widthSet) return;
            foreach (var row in Rows)
            {
                float sum = row.Cells.Sum(c => c.WidthF);
                if (sum > WidthF + 0.5f && sum > 0) foreach (var c in row.Cells) c.WidthF = c.WidthF * WidthF / sum;
            }
        }
        /// <summary>Sets the table height to the sum of its rows.</summary>
        public void AdjustSize() { if (Rows.Count > 0) HeightF = Rows.Sum(r => r.HeightF); }
    }

    // ----- bands -----

    public class Band : XRControl
    {
        public Band() { SubBands = new SubBandCollection(this); }
        protected override SizeF DefaultSizeF => new SizeF(650f, 100f);
        public virtual BandKind BandKind => BandKind.Detail;
        public PageBreak PageBreak { get; set; }
        public PrintOnPages PrintOn { get; set; }
        public bool KeepTogetherWithDetailReports { get; set; }
        public SubBandCollection SubBands { get; }
        public override float WidthF { get => Report == null ? base.WidthF : Report.UsableWidth; set => base.WidthF = value; }
    }
    public class SubBandCollection : Collection<SubBand>
    {
        readonly Band owner;
        internal SubBandCollection(Band owner) { this.owner = owner; }
        public void AddRange(SubBand[] bands) { foreach (var b in bands) Add(b); }
        protected override void InsertItem(int index, SubBand item) { item.parent = owner; base.InsertItem(index, item); }
    }
    public class SubBand : Band { public override BandKind BandKind => BandKind.SubBand; }
    public class DetailBand : Band { public override BandKind BandKind => BandKind.Detail; }
    public class TopMarginBand : Band { public override BandKind BandKind => BandKind.TopMargin; }
    public class BottomMarginBand : Band { public override BandKind BandKind => BandKind.BottomMargin; }
    public class PageHeaderBand : Band { public override BandKind BandKind => BandKind.PageHeader; }
    public class PageFooterBand : Band { public override BandKind BandKind => BandKind.PageFooter; }
    public class ReportHeaderBand : Band { public override BandKind BandKind => BandKind.ReportHeader; }
    public class ReportFooterBand : Band { public override BandKind BandKind => BandKind.ReportFooter; }
    public class GroupHeaderBand : Band
    {
        public override BandKind BandKind => BandKind.GroupHeader;
        public int Level { get; set; }
        public bool RepeatEveryPage { get; set; }
    }
    public class GroupFooterBand : Band { public override BandKind BandKind => BandKind.GroupFooter; public int Level { get; set; } }
    /// <summary>A band holding its own bands, printed once after the report's detail rows.</summary>
    public class DetailReportBand : Band
    {
        public DetailReportBand() { Bands = new BandCollection(this); }
        public override BandKind BandKind => BandKind.DetailReport;
        public BandCollection Bands { get; }
    }

    public class BandCollection : Collection<Band>
    {
        readonly XRControl owner;
        internal BandCollection(XRControl owner) { this.owner = owner; }
        public void AddRange(Band[] bands) { foreach (var b in bands) Add(b); }
        public Band this[BandKind kind] => this.FirstOrDefault(b => b.BandKind == kind);
        public Band this[string name] => this.FirstOrDefault(b => b.Name == name);
        public Band GetBandByType(Type type) => this.FirstOrDefault(b => type.IsInstanceOfType(b));
        protected override void InsertItem(int index, Band item) { item.parent = owner; base.InsertItem(index, item); }
    }

    /// <summary>A report: bands with controls, page settings, and a document of pages created by CreateDocument.</summary>
    public class XtraReport : XRControl, ISupportInitialize, IPageSource, IPrintingSystemHolder, System.ComponentModel.Design.IServiceContainer
    {
        readonly System.ComponentModel.Design.ServiceContainer services = new System.ComponentModel.Design.ServiceContainer();
        public void AddService(Type serviceType, object serviceInstance) => services.AddService(serviceType, serviceInstance);
        public void AddService(Type serviceType, object serviceInstance, bool promote) => services.AddService(serviceType, serviceInstance, promote);
        public void AddService(Type serviceType, System.ComponentModel.Design.ServiceCreatorCallback callback) => services.AddService(serviceType, callback);
        public void AddService(Type serviceType, System.ComponentModel.Design.ServiceCreatorCallback callback, bool promote) => services.AddService(serviceType, callback, promote);
        public void RemoveService(Type serviceType) => services.RemoveService(serviceType);
        public void RemoveService(Type serviceType, bool promote) => services.RemoveService(serviceType, promote);
        public object GetService(Type serviceType) => services.GetService(serviceType);
        /// <summary>Set by StopPageBuilding: the document being built takes no more data rows.</summary>
        internal bool PageBuildingStopped { get; private set; }
        public void StopPageBuilding() => PageBuildingStopped = true;
        internal static readonly Font DefaultFont = new Font("Arial", 9.75f);
        PrintingSystem ps;
        int pageWidth = 850, pageHeight = 1100;
        public XtraReport() { Bands = new BandCollection(this); }
        public BandCollection Bands { get; }
        public Margins Margins { get; set; } = new Margins(100, 100, 100, 100);
        public PaperKind PaperKind { get; set; } = PaperKind.Letter;
        public bool Landscape { get; set; }
        public ReportUnit ReportUnit { get; set; } = ReportUnit.HundredthsOfAnInch;
        public new float Dpi => ReportUnit.ToDpi();
        public string Version { get; set; } = "";
        public string DisplayName { get; set; } = "";
        public object DataSource { get; set; }
        public string DataMember { get; set; } = "";
        public DevExpress.XtraReports.Parameters.ParameterCollection Parameters { get; } = new DevExpress.XtraReports.Parameters.ParameterCollection();
        public bool RequestParameters { get; set; } = true;
        public PrintingSystem PrintingSystem => ps ?? (ps = new PrintingSystem(this));
        public ExportOptions ExportOptions => PrintingSystem.ExportOptions;
        public PageList Pages => PrintingSystem.Pages;
        /// <summary>Paper width in report units (the chosen paper kind's width unless Custom).</summary>
        public int PageWidth { get => PaperKind == PaperKind.Custom ? pageWidth : PaperSizes.Get(PaperKind, Dpi).Width; set { pageWidth = value; } }
        public int PageHeight { get => PaperKind == PaperKind.Custom ? pageHeight : PaperSizes.Get(PaperKind, Dpi).Height; set { pageHeight = value; } }
        /// <summary>Paper size in report units (width, height as set, before Landscape turns the page).</summary>
        public Size PageSize { get => new Size(PageWidth, PageHeight); set { PaperKind = PaperKind.Custom; pageWidth = value.Width; pageHeight = value.Height; } }
        /// <summary>All controls of the report's bands, at any depth, of the given type.</summary>
        public IEnumerable<T> AllControls<T>() where T : XRControl
        {
            IEnumerable<XRControl> Walk(IEnumerable<XRControl> cs) { foreach (var c in cs) { yield return c; foreach (var d in Walk(c.Controls)) yield return d; if (c is Band b) foreach (var d in Walk(b.SubBands)) yield return d; } }
            return Walk(Bands).OfType<T>();
        }
        internal float UsableWidth => (Landscape ? PageHeight : PageWidth) - Margins.Left - Margins.Right;
        public event PrintEventHandler AfterPrintDocument;
        public new event EventHandler AfterPrint;
        int updateLock;
        public void BeginUpdate() => updateLock++;
        public void EndUpdate() { if (updateLock > 0) updateLock--; }
        public void CreateDocument() => CreateDocument(false);
        internal object CurrentRow;
        /// <summary>The data row being printed (the detail band's record while the layout runs).</summary>
        public object GetCurrentRow() => CurrentRow;
        /// <summary>Resolves a list-source DataSource to the list whose rows the layout prints.</summary>
        public void FillDataSource() { if (DataSource is System.ComponentModel.IListSource ls) DataSource = ls.GetList(); }
        /// <summary>FillDataSource for the report's data; this stand-in has no subreports, so this report's is the only one.</summary>
        public void FillDataSources(bool onlyThisReport) => FillDataSource();
        /// <summary>Lays the bands out on pages; the pages replace any the document held.</summary>
        public virtual void CreateDocument(bool buildPagesInBackground)
        {
            PrintingSystem.Document.IsCreating = true;
            PageBuildingStopped = false;
            try
            {
                List<Page> pages;
                try { pages = new ReportLayout(this, 0).Run(); }
                catch (Exception ex)
                {
                    var args = new ExceptionEventArgs(ex);
                    PrintingSystem.OnCreateDocumentException(args);
                    if (!args.Handled) throw;
                    return;
                }
                if (AllControls<XRPageInfo>().Any()) pages = new ReportLayout(this, pages.Count).Run(); // again, now that the page count is known
                Pages.Clear();
                Pages.AddRange(pages);
                for (int i = 0; i < Pages.Count; i++) Pages[i].Index = i;
            }
            finally { PrintingSystem.Document.IsCreating = false; }
            AfterPrint?.Invoke(this, EventArgs.Empty);
            AfterPrintDocument?.Invoke(this, new PrintEventArgs());
        }
        public void ModifyDocument(Action<Document> callback) { callback(PrintingSystem.Document); for (int i = 0; i < Pages.Count; i++) Pages[i].Index = i; }
        void EnsureDocument() { if (Pages.Count == 0) CreateDocument(); }
        public void ExportToPdf(string path) => ExportToPdf(path, null);
        public void ExportToPdf(string path, PdfExportOptions options) { EnsureDocument(); DocumentWriter.WritePdf(this, path, options ?? ExportOptions.Pdf); }
        public void ExportToPdf(Stream stream, PdfExportOptions options = null) { EnsureDocument(); DocumentWriter.WritePdf(this, stream, options ?? ExportOptions.Pdf); }
        public void ExportToXlsx(string path) => ExportToXlsx(path, null);
        public void ExportToXlsx(string path, XlsxExportOptions options) { EnsureDocument(); var o = options ?? ExportOptions.Xlsx; DocumentWriter.WriteExcel(this, path, true, o, o.ExportMode != XlsxExportMode.SingleFile); }
        public void ExportToXls(string path) => ExportToXls(path, null);
        public void ExportToXls(string path, XlsExportOptions options) { EnsureDocument(); var o = options ?? ExportOptions.Xls; DocumentWriter.WriteExcel(this, path, false, o, o.ExportMode != XlsExportMode.SingleFile); }
        public void ExportToImage(string path) => ExportToImage(path, null);
        public void ExportToImage(string path, ImageExportOptions options) { EnsureDocument(); DocumentWriter.WriteImage(this, path, options ?? ExportOptions.Image); }
        public void ShowPreviewDialog()
        {
            // This stub shows a plain 900 by 700 WinForms form holding a DocumentViewer, rather
            // than the DevExpress print preview form with its toolbar and commands.
            using (var f = new Form { Text = DisplayName, Width = 900, Height = 700 })
            using (var v = new DocumentViewer { Dock = DockStyle.Fill })
            { f.Controls.Add(v); v.DocumentSource = this; f.ShowDialog(); }
        }
        protected override void Dispose(bool disposing) { if (disposing) Pages.Clear(); base.Dispose(disposing); }
    }

    /// <summary>Prints or previews a report.</summary>
    public class ReportPrintTool : PrintTool
    {
        public ReportPrintTool(XtraReport report) : this(report, true) { }
        public ReportPrintTool(XtraReport report, bool createDocument) : base(report.PrintingSystem) { Report = report; if (createDocument && report.Pages.Count == 0) report.CreateDocument(); }
        public XtraReport Report { get; }
        public void ShowPreviewDialog() => Report.ShowPreviewDialog();
    }

    internal static class PaperSizes
    {
        public static Size Get(PaperKind kind, float dpi)
        {
            Size s; // hundredths of an inch
            switch (kind)
            {
                case PaperKind.A4: s = new Size(827, 1169); break;
                case PaperKind.A3: s = new Size(1169, 1654); break;
                case PaperKind.A5: s = new Size(583, 827); break;
                case PaperKind.Legal: s = new Size(850, 1400); break;
                case PaperKind.Tabloid: s = new Size(1100, 1700); break;
                case PaperKind.Executive: s = new Size(725, 1050); break;
                // Paper kinds not listed above, such as B5, get Letter dimensions in this stub,
                // whereas DevExpress uses each PaperKind's own size.
                default: s = new Size(850, 1100); break;
            }
            return new Size((int)Math.Round(s.Width * dpi / 100f), (int)Math.Round(s.Height * dpi / 100f));
        }
    }
}

namespace DevExpress.XtraReports.Parameters
{
    public class Parameter : Component
    {
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public object Value { get; set; }
        public Type Type { get; set; } = typeof(string);
        public bool Visible { get; set; } = true;
    }
    public class ParameterCollection : System.Collections.ObjectModel.Collection<Parameter>
    {
        public Parameter this[string name] => this.FirstOrDefault(p => p.Name == name);
        public void AddRange(Parameter[] items) { foreach (var p in items) Add(p); }
    }
}

namespace DevExpress.XtraPrinting
{
    public enum ImageAlignment { Default, TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight }
}
