// Stand-in for DevExpress XtraReports/XtraPrinting rendering: lays report bands on pages and writes PDF (PDFsharp), images and Excel (DocumentFormat.OpenXml).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using DevExpress.Export;
using DevExpress.Export.Xl;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrinting.Native;
using DevExpress.XtraReports.UI;
using OX = DocumentFormat.OpenXml;
using S = DocumentFormat.OpenXml.Spreadsheet;
using X = DocumentFormat.OpenXml.Drawing.Spreadsheet;
using A = DocumentFormat.OpenXml.Drawing;

namespace DevExpress.XtraReports.UI
{
    /// <summary>Lays a report's bands on pages: margins and page header/footer on each page, then report header,
    /// group headers, the detail band (once per data row), group footers and report footer, each followed by its sub-bands.</summary>
    internal class ReportLayout
    {
        const float PixelDpi = 96f;
        const float MaxPaperInches = 44f;
        readonly XtraReport report;
        readonly float dpi, pageW, pageH, scale;
        readonly List<Page> pages = new List<Page>();
        Bitmap bmp; Graphics g; Page page;
        float y, bottom;
        bool pageEmpty;
        object currentRow;
        readonly HashSet<Band> printedOnce = new HashSet<Band>();
        readonly List<Band> repeatHeaders = new List<Band>();

        readonly int knownTotal;
        public ReportLayout(XtraReport r, int knownTotal)
        {
            this.knownTotal = knownTotal;
            report = r; dpi = r.Dpi;
            pageW = r.Landscape ? r.PageHeight : r.PageWidth;
            pageH = r.Landscape ? r.PageWidth : r.PageHeight;
            // A custom page far larger than any paper (sized so that a whole table stays in one piece) is cut to the
            // report's content width and to a tall sheet's height; what is taller goes on further pages.
            if (pageW > MaxPaperInches * dpi)
            {
                float contentW = r.Bands.SelectMany(b => new[] { b }.Concat(b.SubBands)).SelectMany(b => b.Controls).Select(c => c.RightF).DefaultIfEmpty(0f).Max();
                pageW = Math.Max(contentW + r.Margins.Left + r.Margins.Right, 8.5f * dpi);
            }
            if (pageH > MaxPaperInches * dpi) pageH = MaxPaperInches * dpi;
            var doc = r.PrintingSystem.Document;
            float s = doc.ScaleFactor <= 0 ? 1f : doc.ScaleFactor;
            if (doc.AutoFitToPagesWidth > 0)
            {
                float content = r.Bands.SelectMany(b => new[] { b }.Concat(b.SubBands)).SelectMany(b => b.Controls).Where(c => c.Visible).Select(c => c.RightF).DefaultIfEmpty(0f).Max();
                float avail = r.UsableWidth * doc.AutoFitToPagesWidth;
                s = content > avail && content > 0 ? avail / content : 1f;
                doc.ScaleFactor = s;
            }
            scale = s;
        }

        float Left => report.Margins.Left;
        float ContentTop => report.Margins.Top;
        float ContentBottom => pageH - report.Margins.Bottom;

        public List<Page> Run()
        {
            var bands = report.Bands.ToList();
            var sequence = new List<Band>();
            sequence.AddRange(bands.OfType<ReportHeaderBand>());
            var groups = bands.OfType<GroupHeaderBand>().OrderByDescending(b => b.Level).ToList();
            var progress = report.PrintingSystem.ProgressReflector;
            var rows = DataRows().ToList();
            progress?.InitializeRange(Math.Max(1, rows.Count));
            NewPage();
            foreach (var b in sequence) PrintWithSubBands(b);
            // Each group header prints once, before all detail rows, and each group footer prints
            // once after them. The rows are never split by group fields, whereas DevExpress prints
            // a group's header and footer around every run of rows that share its field values.
            foreach (var b in groups) { PrintWithSubBands(b); if (b.RepeatEveryPage) repeatHeaders.Add(b); }
            var detail = bands.OfType<DetailBand>().FirstOrDefault();
            for (int i = 0; i < rows.Count && !report.PageBuildingStopped; i++)
            {
                currentRow = rows[i];
                report.CurrentRow = currentRow;
                if (detail != null) PrintWithSubBands(detail);
                progress?.RangeValue(i + 1);
            }
            // Each detail report band prints once, after every master row, and takes its bindings
            // from the last master row. DevExpress instead prints a detail report for each master
            // row, filled from its own data member.
            foreach (var dr in bands.OfType<DetailReportBand>().Where(d => d.Visible)) foreach (var b in dr.Bands) PrintWithSubBands(b);
            currentRow = rows.LastOrDefault();
            report.CurrentRow = currentRow;
            foreach (var b in bands.OfType<GroupFooterBand>().OrderBy(b => b.Level)) PrintWithSubBands(b);
            foreach (var b in bands.OfType<ReportFooterBand>()) PrintWithSubBands(b);
            FinishPage();
            progress?.MaximizeRange();
            return pages;
        }

        IEnumerable<object> DataRows()
        {
            var ds = report.DataSource;
            if (ds is System.Data.DataTable dt) return dt.DefaultView.Cast<object>();
            if (ds is IListSource ls) return ls.GetList().Cast<object>();
            if (ds is IEnumerable en && !(ds is string)) return en.Cast<object>();
            return new object[] { null };
        }

        void PrintWithSubBands(Band b)
        {
            if (!b.Visible) return;
            PrintBand(b);
            foreach (var sb in b.SubBands) if (sb.Visible) PrintBand(sb);
        }

        void PrintBand(Band b)
        {
            bool first = printedOnce.Add(b);
            if (!pageEmpty && (b.PageBreak == PageBreak.BeforeBand || (b.PageBreak == PageBreak.BeforeBandExceptFirstEntry && !first))) { FinishPage(); NewPage(); }
            if (!Prepare(b)) return;
            float full = MeasureBand(b), h = full * scale;
            bool fitsPage = h <= bottom - ContentTop + 0.5f;
            if (!pageEmpty && y + h > bottom && (fitsPage || b.KeepTogether)) { FinishPage(); NewPage(); Prepare(b); }
            if (y + h <= bottom + 0.5f) { DrawBand(b, y); y += h; pageEmpty = false; }
            else
            {
                // taller than the room left: print it in slices, breaking between table rows or controls where possible
                var breaks = BreakPoints(b, full);
                float offset = 0;
                while (offset < full - 0.01f)
                {
                    float room = (bottom - y) / scale;
                    float end = breaks.Where(v => v > offset + 0.01f && v <= offset + room + 0.01f).DefaultIfEmpty(offset + room).Max();
                    if (end - offset < 1f) end = Math.Min(full, offset + Math.Max(room, 1f));
                    DrawBand(b, y, null, offset, end - offset);
                    y += (end - offset) * scale; pageEmpty = false;
                    offset = end;
                    if (offset < full - 0.01f) { FinishPage(); NewPage(); }
                }
            }
            // AfterBandExceptLastEntry is treated here the same as AfterBand, so a page break also
            // follows the band's last entry. DevExpress leaves that final break out.
            if (b.PageBreak == PageBreak.AfterBand || b.PageBreak == PageBreak.AfterBandExceptLastEntry) { FinishPage(); NewPage(); }
        }

        void NewPage()
        {
            int w = (int)Math.Ceiling(pageW / dpi * PixelDpi), h = (int)Math.Ceiling(pageH / dpi * PixelDpi);
            bmp = new Bitmap(Math.Max(1, w), Math.Max(1, h));
            bmp.SetResolution(PixelDpi, PixelDpi);
            g = Graphics.FromImage(bmp);
            g.Clear(Color.White);
            g.ScaleTransform(PixelDpi / dpi, PixelDpi / dpi); // drawing is in report units (libgdiplus ignores PageScale)
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            page = null;
            pageEmpty = true;
            y = ContentTop;
            bottom = ContentBottom;
            var cells = new List<PageCell>();
            pendingCells = cells;
            foreach (var b in report.Bands.OfType<TopMarginBand>()) if (Prepare(b)) DrawBand(b, 0, 1f);
            // PrintsHere only tests for the first page when a report header is visible. So PrintOn
            // values that exclude the report footer's page still print page headers and footers on
            // that last page, unlike DevExpress.
            foreach (var b in report.Bands.OfType<PageFooterBand>()) if (b.Visible && PrintsHere(b)) bottom -= MeasureBand(b) * scale;
            foreach (var b in report.Bands.OfType<PageHeaderBand>())
            {
                if (!b.Visible || !PrintsHere(b)) continue;
                if (b.PageBreak == PageBreak.BeforeBandExceptFirstEntry || b.PageBreak == PageBreak.BeforeBand) { } // a header starts every page anyway
                if (Prepare(b)) { DrawBand(b, y); y += MeasureBand(b) * scale; }
            }
            foreach (var b in repeatHeaders) if (Prepare(b)) { DrawBand(b, y); y += MeasureBand(b) * scale; }
        }
        /// <summary>PrintOn: page headers and footers may skip the page that holds the report header.</summary>
        bool PrintsHere(Band b) => !(pages.Count == 0 && report.Bands.OfType<ReportHeaderBand>().Any(h => h.Visible) && (b.PrintOn == PrintOnPages.NotWithReportHeader || b.PrintOn == PrintOnPages.NotWithReportHeaderAndReportFooter));
        List<PageCell> pendingCells;
        readonly Dictionary<Font, Font> fonts = new Dictionary<Font, Font>();
        /// <summary>The font to draw with: the world transform shrinks text by 96/dpi, so the size is raised to match.</summary>
        Font F(Font f)
        {
            if (Math.Abs(dpi - PixelDpi) < 0.01f) return f;
            if (!fonts.TryGetValue(f, out var s)) fonts[f] = s = new Font(f.FontFamily, f.SizeInPoints * dpi / PixelDpi, f.Style, GraphicsUnit.Point);
            return s;
        }

        void FinishPage()
        {
            if (bmp == null) return;
            foreach (var b in report.Bands.OfType<PageFooterBand>()) if (PrintsHere(b) && Prepare(b)) DrawBand(b, bottom);
            foreach (var b in report.Bands.OfType<BottomMarginBand>()) if (Prepare(b)) DrawBand(b, ContentBottom, 1f);
            g.Dispose();
            using (var ms = new MemoryStream())
            {
                bmp.Save(ms, ImageFormat.Png);
                page = new Page(ms.ToArray(), bmp.Size, dpi);
            }
            page.Cells.AddRange(pendingCells);
            pages.Add(page);
            bmp.Dispose(); bmp = null;
        }

        // ----- data bindings and BeforePrint -----

        /// <summary>Applies bindings and raises BeforePrint on the band and its controls; false when the band is cancelled.</summary>
        bool Prepare(XRControl c)
        {
            if (!c.Visible) return false;
            // When no total is known, the total passed in is the current page number, so a "page N
            // of M" text shows how far the layout has reached. DevExpress shows the document's
            // final page count.
            if (c is XRPageInfo pi) pi.Text = pi.Compose(pages.Count + 1, knownTotal > 0 ? knownTotal : pages.Count + 1);
            foreach (var bd in c.DataBindings) SetProperty(c, bd.PropertyName, Format(GetField(currentRow ?? bd.DataSource, bd.DataMember), bd.FormatString));
            // Only expression bindings on the BeforePrint event are evaluated. Bindings on
            // PrintOnPage, which DevExpress evaluates when a control is placed on a page, have no
            // effect here.
            foreach (var eb in c.ExpressionBindings.Where(e => e.EventName == "BeforePrint"))
                SetProperty(c, eb.PropertyName, new ExpressionEvaluator(currentRow).Evaluate(eb.Expression));
            var e = new PrintEventArgs();
            c.OnBeforePrint(e);
            if (e.Cancel) return false;
            foreach (var child in c.Controls.ToList()) if (child.Visible) Prepare(child);
            return true;
        }

        static object Format(object v, string fmt) => string.IsNullOrEmpty(fmt) || v == null ? v : string.Format(CultureInfo.CurrentCulture, fmt.Contains("{") ? fmt : "{0:" + fmt + "}", v);

        internal static object GetField(object row, string member)
        {
            if (row == null || string.IsNullOrEmpty(member)) return row;
            if (row is System.Data.DataRowView rv) return rv.Row.Table.Columns.Contains(member) ? rv[member] : null;
            if (row is System.Data.DataRow dr) return dr.Table.Columns.Contains(member) ? dr[member] : null;
            if (row is IDictionary d) return d.Contains(member) ? d[member] : null;
            var p = TypeDescriptor.GetProperties(row).Find(member, true);
            return p?.GetValue(row);
        }

        static void SetProperty(XRControl c, string path, object value)
        {
            if (path == "Font.Bold" || path == "Font.Italic" || path == "Font.Strikeout" || path == "Font.Underline")
            {
                var flag = (FontStyle)Enum.Parse(typeof(FontStyle), path.Substring(5));
                bool on = Convert.ToBoolean(value ?? false);
                var f = c.Font;
                var style = on ? f.Style | flag : f.Style & ~flag;
                if (style != f.Style) c.Font = new Font(f, style);
                return;
            }
            var prop = c.GetType().GetProperty(path);
            if (prop == null || !prop.CanWrite) return;
            if (prop.PropertyType == typeof(string)) prop.SetValue(c, value == null || value is DBNull ? "" : Convert.ToString(value, CultureInfo.CurrentCulture));
            else if (prop.PropertyType == typeof(Color)) prop.SetValue(c, value is Color col ? col : Color.FromName(Convert.ToString(value)));
            else if (value != null && prop.PropertyType.IsInstanceOfType(value)) prop.SetValue(c, value);
            else if (value != null && !(value is DBNull)) prop.SetValue(c, Convert.ChangeType(value, prop.PropertyType, CultureInfo.InvariantCulture));
        }

        // ----- measuring -----

        readonly Dictionary<WinControlContainer, XRTable> printables = new Dictionary<WinControlContainer, XRTable>();
        /// <summary>A hosted printable control (a grid) prints as a table of its rows at the container's place.</summary>
        XRControl Resolve(XRControl c)
        {
            if (!(c is WinControlContainer wc) || !(wc.WinControl is IPrintable p)) return c;
            if (printables.TryGetValue(wc, out var t)) return (XRControl)t ?? wc;
            var pt = p.GetPrintTable();
            if (pt == null) { printables[wc] = null; return wc; }
            t = new XRTable { LeftF = wc.LeftF, TopF = wc.TopF, Borders = DevExpress.XtraPrinting.BorderSide.All, Font = pt.Font ?? wc.Font };
            float sumPx = Math.Max(1, pt.Widths.Sum());
            float width = pt.AutoWidth ? Math.Max(wc.WidthF, report.UsableWidth - wc.LeftF) : sumPx / PixelDpi * dpi;
            t.WidthF = width;
            float[] w = pt.Widths.Select(x => x / sumPx * width).ToArray();
            void AddRow(string[] cells, bool header, bool group, int level, object[] values)
            {
                var row = new XRTableRow { HeightF = 0.25f * dpi };
                if (group) { row.Cells.Add(new XRTableCell { Text = new string(' ', 2 * level) + (cells.FirstOrDefault() ?? ""), WidthF = width, Font = new Font(t.Font, FontStyle.Bold), BackColor = Color.Gainsboro }); }
                else for (int i = 0; i < w.Length; i++)
                    {
                        var cell = new XRTableCell { Text = i < cells.Length ? cells[i] : "", WidthF = w[i], Padding = new PaddingInfo(3, 3, 1, 1, 100f) };
                        if (values != null && i < values.Length) cell.Value = values[i];
                        if (header) { cell.Font = pt.HeaderFont ?? new Font(t.Font, FontStyle.Bold); cell.BackColor = Color.WhiteSmoke; }
                        row.Cells.Add(cell);
                    }
                t.Rows.Add(row);
            }
            AddRow(pt.Headers.ToArray(), true, false, 0, null);
            foreach (var r in pt.Rows) AddRow(r.Cells, false, r.IsGroup, r.Level, r.Values);
            printables[wc] = t;
            return t;
        }

        float MeasureBand(Band b)
        {
            float h = b.HeightF;
            foreach (var c0 in b.Controls) { var c = Resolve(c0); if (c.Visible) h = Math.Max(h, c.TopF + Measure(c, c.WidthF)); }
            return h;
        }

        float Measure(XRControl c, float width)
        {
            switch (c)
            {
                case XRTable t: return Math.Max(t.Rows.Count == 0 ? t.HeightF : 0f, t.Rows.Where(r => r.Visible).Sum(r => RowHeight(r, width)));
                case XRTableRow r: return RowHeight(r, width);
                case XRFieldEmbeddableControl l when l.CanGrow: return Math.Max(l.HeightF, TextHeight(l, width));
                default:
                    float h = c.HeightF;
                    if (!(c is XRFieldEmbeddableControl) && !(c is XRPictureBox))
                        foreach (var ch in c.Controls) if (ch.Visible) h = Math.Max(h, ch.TopF + Measure(ch, ch.WidthF));
                    return h;
            }
        }

        float RowHeight(XRTableRow r, float tableWidth)
        {
            float h = r.HeightF;
            var widths = CellWidths(r, tableWidth);
            int i = 0;
            foreach (var cell in r.Cells)
            {
                float w = widths[i++];
                if (!cell.Visible) continue;
                if (cell.CanGrow) h = Math.Max(h, TextHeight(cell, w));
                foreach (var ch in cell.Controls) if (ch.Visible) h = Math.Max(h, ch.TopF + Measure(ch, ch.WidthF));
            }
            return h;
        }

        static float[] CellWidths(XRTableRow r, float tableWidth)
        {
            var cells = r.Cells.ToList();
            var w = new float[cells.Count];
            if (cells.Count == 0) return w;
            float set = cells.Where(c => c.widthSet).Sum(c => c.WidthF);
            int unset = cells.Count(c => !c.widthSet);
            float rest = unset > 0 ? Math.Max(0f, (tableWidth - set) / unset) : 0f;
            for (int i = 0; i < cells.Count; i++) w[i] = cells[i].widthSet ? cells[i].WidthF : rest;
            float total = w.Sum();
            if (unset == 0 && total > 0 && Math.Abs(total - tableWidth) > 0.5f) for (int i = 0; i < w.Length; i++) w[i] *= tableWidth / total;
            return w;
        }

        float TextHeight(XRControl c, float width)
        {
            if (string.IsNullOrEmpty(c.Text)) return c.CanShrink ? 0f : c.HeightF;
            float inner = Math.Max(1f, width - c.Padding.Left - c.Padding.Right);
            var sz = g.MeasureString(c.Text, F(c.Font), new SizeF(inner, 100000f), MakeFormat(c));
            return sz.Height + c.Padding.Top + c.Padding.Bottom + 2f;
        }

        static StringFormat MakeFormat(XRControl c)
        {
            var f = new StringFormat();
            string a = c.TextAlignment.ToString();
            f.LineAlignment = a.StartsWith("Top") ? StringAlignment.Near : a.StartsWith("Bottom") ? StringAlignment.Far : StringAlignment.Center;
            f.Alignment = a.EndsWith("Left") || a.EndsWith("Justify") ? StringAlignment.Near : a.EndsWith("Right") ? StringAlignment.Far : StringAlignment.Center;
            if (!c.WordWrap) f.FormatFlags |= StringFormatFlags.NoWrap;
            f.Trimming = c.TextTrimming;
            return f;
        }

        // ----- drawing -----

        /// <summary>Y positions (band units) where the band may be cut: between table rows and between controls.</summary>
        List<float> BreakPoints(Band b, float full)
        {
            var list = new List<float> { full };
            foreach (var c in b.Controls.Where(x => x.Visible).Select(Resolve))
            {
                list.Add(c.TopF);
                if (c is XRTable t) { float yy = t.TopF; foreach (var r in t.Rows.Where(r => r.Visible)) { yy += RowHeight(r, t.WidthF); list.Add(yy); } }
                else list.Add(c.TopF + Measure(c, c.WidthF));
            }
            return list.Distinct().OrderBy(v => v).ToList();
        }

        void DrawBand(Band b, float top, float? s = null, float offset = 0f, float slice = float.MaxValue)
        {
            var st = g.Save();
            float k = s ?? scale;
            g.TranslateTransform(Left, top);
            g.ScaleTransform(k, k);
            g.TranslateTransform(0, -offset);
            float h = MeasureBand(b);
            if (slice < float.MaxValue) g.SetClip(new RectangleF(-10000f, offset, 30000f, slice));
            clipTop = offset; clipBottom = slice < float.MaxValue ? offset + slice : float.MaxValue;
            originX = Left; originY = top - offset * k; originK = k;
            Fill(b.BackColor, new RectangleF(0, 0, b.WidthF, h));
            foreach (var c0 in b.Controls) { var c = Resolve(c0); if (c.Visible) DrawControl(c, c.LeftF, c.TopF, c.WidthF, Measure(c, c.WidthF)); }
            g.Restore(st);
        }
        float originX, originY, originK, clipTop, clipBottom = float.MaxValue;

        void Fill(Color color, RectangleF r) { if (!color.IsEmpty && color.A > 0) using (var br = new SolidBrush(color)) g.FillRectangle(br, r); }

        void DrawControl(XRControl c, float x, float y0, float w, float h)
        {
            var r = new RectangleF(x, y0, w, h);
            Fill(c.BackColor, r);
            switch (c)
            {
                case XRTable t:
                    float ry = y0;
                    foreach (var row in t.Rows)
                    {
                        if (!row.Visible) continue;
                        float rh = RowHeight(row, w);
                        Fill(row.BackColor, new RectangleF(x, ry, w, rh));
                        var widths = CellWidths(row, w);
                        float cx = x; int i = 0;
                        foreach (var cell in row.Cells)
                        {
                            float cw = widths[i++];
                            if (cell.Visible) { DrawControl(cell, cx, ry, cw, rh); DrawBorders(row, new RectangleF(x, ry, w, rh), cell, new RectangleF(cx, ry, cw, rh)); }
                            cx += cw;
                        }
                        ry += rh;
                    }
                    break;
                case XRFieldEmbeddableControl l: DrawText(l, r); break;
                case XRPictureBox p: DrawPicture(p.Image, p.Sizing, r); break;
                case WinControlContainer wc when wc.WinControl is IPrintable pr:
                    // a control's picture wider than the page is zoomed to the page's printable width
                    var fit = new RectangleF(r.X, r.Y, Math.Max(1f, Math.Min(r.Width, report.UsableWidth / originK - r.X)), r.Height);
                    using (var pic = pr.GetPrintImage()) if (pic != null) DrawPicture(pic, ImageSizeMode.ZoomImage, fit);
                    break;
                case WinControlContainer wc when wc.WinControl != null:
                    var ctl = wc.WinControl;
                    if (ctl.Width > 0 && ctl.Height > 0)
                        using (var shot = new Bitmap(ctl.Width, ctl.Height))
                        {
                            ctl.DrawToBitmap(shot, new Rectangle(Point.Empty, ctl.Size));
                            DrawPicture(shot, ImageSizeMode.ZoomImage, r);
                        }
                    break;
            }
            if (!(c is XRTable))
                foreach (var ch in c.Controls) if (ch.Visible && !(ch is XRTableRow)) DrawControl(ch, x + ch.LeftF, y0 + ch.TopF, ch.WidthF, Measure(ch, ch.WidthF));
            if (!(c is XRTableCell)) DrawBorders(c, r, null, r);
        }

        void DrawBorders(XRControl c, RectangleF r, XRTableCell cell, RectangleF cr)
        {
            var src = cell != null && cell.Borders != BorderSide.None ? (XRControl)cell : c;
            var sides = src.Borders;
            if (cell != null && sides == BorderSide.None) sides = c.Borders == BorderSide.None ? c.Parent?.Borders ?? BorderSide.None : c.Borders;
            if (sides == BorderSide.None) return;
            var color = !src.BorderColor.IsEmpty ? src.BorderColor : !c.BorderColor.IsEmpty ? c.BorderColor : Color.Black;
            using (var pen = new Pen(color, src.BorderWidth * dpi / 96f))
            {
                var b = cell != null ? cr : r;
                if ((sides & BorderSide.Left) != 0) g.DrawLine(pen, b.Left, b.Top, b.Left, b.Bottom);
                if ((sides & BorderSide.Top) != 0) g.DrawLine(pen, b.Left, b.Top, b.Right, b.Top);
                if ((sides & BorderSide.Right) != 0) g.DrawLine(pen, b.Right, b.Top, b.Right, b.Bottom);
                if ((sides & BorderSide.Bottom) != 0) g.DrawLine(pen, b.Left, b.Bottom, b.Right, b.Bottom);
            }
        }

        void DrawText(XRFieldEmbeddableControl l, RectangleF r)
        {
            string text = l.Text ?? "";
            var inner = new RectangleF(r.X + l.Padding.Left, r.Y + l.Padding.Top, Math.Max(1f, r.Width - l.Padding.Left - l.Padding.Right), Math.Max(1f, r.Height - l.Padding.Top - l.Padding.Bottom));
            var font = l.Font;
            using (var f = MakeFormat(l))
            {
                Font shrunk = null;
                // Text is only ever shrunk, in half-point steps down to 4 points. ShrinkAndGrow
                // never enlarges the font and GrowOnly does nothing, while DevExpress grows the
                // text to fill the control in those modes.
                if ((l.TextFitMode == TextFitMode.ShrinkOnly || l.TextFitMode == TextFitMode.ShrinkAndGrow) && text.Length > 0)
                {
                    float size = font.Size;
                    while (size > 4f && g.MeasureString(text, shrunk ?? F(font), new SizeF(inner.Width, 100000f), f).Height > inner.Height + 0.5f)
                    { size -= 0.5f; shrunk?.Dispose(); shrunk = new Font(font.FontFamily, size * dpi / PixelDpi, font.Style, GraphicsUnit.Point); }
                }
                using (var br = new SolidBrush(l.EffectiveForeColor)) g.DrawString(text, shrunk ?? F(font), br, inner, f);
                shrunk?.Dispose();
            }
            if ((text.Length > 0 || l.Value != null) && r.Top >= clipTop - 0.5f && r.Top < clipBottom - 0.5f)
                pendingCells.Add(new PageCell { Bounds = ToPage(r), Text = text, Value = l.Value, XlsxFormat = l.XlsxFormatString, Font = font, ForeColor = l.EffectiveForeColor, BackColor = l.EffectiveBackColor });
        }

        RectangleF ToPage(RectangleF r) => new RectangleF(originX + r.X * originK, originY + r.Y * originK, r.Width * originK, r.Height * originK);

        void DrawPicture(Image img, ImageSizeMode mode, RectangleF r)
        {
            if (img == null) return;
            var st = g.Save();
            g.SetClip(r);
            RectangleF d;
            float hr = img.HorizontalResolution > 1 ? img.HorizontalResolution : PixelDpi, vr = img.VerticalResolution > 1 ? img.VerticalResolution : PixelDpi;
            float iw = img.Width / hr * dpi, ih = img.Height / vr * dpi;
            switch (mode)
            {
                case ImageSizeMode.StretchImage: d = r; break;
                case ImageSizeMode.ZoomImage:
                case ImageSizeMode.Squeeze:
                case ImageSizeMode.Cover:
                    float k = mode == ImageSizeMode.Cover ? Math.Max(r.Width / iw, r.Height / ih) : Math.Min(r.Width / iw, r.Height / ih);
                    if (mode == ImageSizeMode.Squeeze) k = Math.Min(1f, k);
                    d = new RectangleF(r.X + (r.Width - iw * k) / 2, r.Y + (r.Height - ih * k) / 2, iw * k, ih * k); break;
                case ImageSizeMode.CenterImage: d = new RectangleF(r.X + (r.Width - iw) / 2, r.Y + (r.Height - ih) / 2, iw, ih); break;
                default: d = new RectangleF(r.X, r.Y, iw, ih); break;
            }
            g.DrawImage(img, d);
            g.Restore(st);
            if (r.Top >= clipTop - 0.5f && r.Top < clipBottom - 0.5f) pendingCells.Add(new PageCell { Bounds = ToPage(r), Image = img.Clone() as Image });
        }
    }

}

namespace DevExpress.XtraPrinting.Native
{
    /// <summary>Evaluates the small expression language of expression bindings: [Field], literals, Not/And/Or,
    /// comparisons, + - * /, and the functions Iif, Len, PadLeft, PadRight, Trim, ToStr, Upper, Lower, Abs, Round.</summary>
    public class ExpressionEvaluator
    {
        readonly object row;
        string s; int p;
        public ExpressionEvaluator(object row) { this.row = row; }
        /// <summary>A field of a data row: DataRowView/DataRow column, dictionary entry or property.</summary>
        public static object GetField(object row, string member) => ReportLayout.GetField(row, member);
        public object Evaluate(string expr) { s = expr ?? ""; p = 0; var v = Or(); Skip(); if (p < s.Length) throw new FormatException("Unexpected text in expression: " + s.Substring(p)); return v; }
        void Skip() { while (p < s.Length && char.IsWhiteSpace(s[p])) p++; }
        bool Word(string w)
        {
            Skip();
            if (string.Compare(s, p, w, 0, w.Length, StringComparison.OrdinalIgnoreCase) != 0) return false;
            if (char.IsLetter(w[0]) && p + w.Length < s.Length && char.IsLetterOrDigit(s[p + w.Length])) return false;
            p += w.Length; return true;
        }
        object Or() { var a = And(); while (Word("Or") || Word("||")) { var b = And(); a = B(a) || B(b); } return a; }
        object And() { var a = Not(); while (Word("And") || Word("&&")) { var b = Not(); a = B(a) && B(b); } return a; }
        object Not() => Word("Not") || Word("!") ? (object)!B(Not()) : Cmp();
        object Cmp()
        {
            var a = Add();
            foreach (var op in new[] { ">=", "<=", "<>", "!=", "==", "=", ">", "<" })
                if (Word(op))
                {
                    var b = Add(); int c = Compare(a, b);
                    switch (op) { case ">=": return c >= 0; case "<=": return c <= 0; case "<>": case "!=": return c != 0; case ">": return c > 0; case "<": return c < 0; default: return c == 0; }
                }
            return a;
        }
        object Add()
        {
            var a = Mul();
            while (true)
            {
                if (Word("+")) { var b = Mul(); a = IsNum(a) && IsNum(b) ? (object)(D(a) + D(b)) : Str(a) + Str(b); }
                else if (Word("-")) a = D(a) - D(Mul());
                else return a;
            }
        }
        object Mul()
        {
            var a = Unary();
            while (true) { if (Word("*")) a = D(a) * D(Unary()); else if (Word("/")) a = D(a) / D(Unary()); else return a; }
        }
        object Unary() => Word("-") ? (object)(-D(Unary())) : Atom();
        object Atom()
        {
            Skip();
            if (p >= s.Length) throw new FormatException("Expression ends early: " + s);
            char ch = s[p];
            if (ch == '(') { p++; var v = Or(); Word(")"); return v; }
            if (ch == '[') { int e = s.IndexOf(']', p); string name = s.Substring(p + 1, e - p - 1); p = e + 1; var v = GetField(row, name); return v is DBNull ? null : v; }
            if (ch == '\'') { var sb = new System.Text.StringBuilder(); p++; while (p < s.Length) { if (s[p] == '\'') { if (p + 1 < s.Length && s[p + 1] == '\'') { sb.Append('\''); p += 2; continue; } p++; break; } sb.Append(s[p++]); } return sb.ToString(); }
            // Numeric literals always parse as double, and Len below also returns a double.
            // DevExpress gives integers for integer literals and for Len, so comparisons and
            // string output of such values can differ.
            if (char.IsDigit(ch) || ch == '.') { int st = p; while (p < s.Length && (char.IsDigit(s[p]) || s[p] == '.')) p++; return double.Parse(s.Substring(st, p - st), CultureInfo.InvariantCulture); }
            int a = p; while (p < s.Length && (char.IsLetterOrDigit(s[p]) || s[p] == '_')) p++;
            string id = s.Substring(a, p - a);
            if (id.Equals("True", StringComparison.OrdinalIgnoreCase)) return true;
            if (id.Equals("False", StringComparison.OrdinalIgnoreCase)) return false;
            if (id.Equals("Null", StringComparison.OrdinalIgnoreCase)) return null;
            var args = new List<object>();
            if (Word("(")) { if (!Word(")")) { do args.Add(Or()); while (Word(",")); Word(")"); } }
            switch (id.ToLowerInvariant())
            {
                case "iif": for (int i = 0; i + 1 < args.Count; i += 2) if (B(args[i])) return args[i + 1]; return args.Count % 2 == 1 ? args[args.Count - 1] : null;
                case "len": return (double)Str(args[0]).Length;
                case "padleft": return Str(args[0]).PadLeft((int)D(args[1]), args.Count > 2 ? Str(args[2])[0] : ' ');
                case "padright": return Str(args[0]).PadRight((int)D(args[1]), args.Count > 2 ? Str(args[2])[0] : ' ');
                case "trim": return Str(args[0]).Trim();
                case "upper": return Str(args[0]).ToUpper();
                case "lower": return Str(args[0]).ToLower();
                case "tostr": return Str(args[0]);
                case "abs": return Math.Abs(D(args[0]));
                case "round": return Math.Round(D(args[0]), args.Count > 1 ? (int)D(args[1]) : 0);
                case "isnull": return args.Count == 1 ? (object)(args[0] == null) : args[0] ?? args[1];
                // Any function not listed here throws FormatException, although DevExpress
                // expressions offer many more, such as Substring, Concat and the date functions.
                default: throw new FormatException("Unknown function in expression: " + id);
            }
        }
        static bool IsNum(object o) => o is double || o is int || o is long || o is float || o is decimal || o is short || o is byte;
        static double D(object o) => o == null ? 0 : o is bool b ? (b ? 1 : 0) : Convert.ToDouble(o, CultureInfo.InvariantCulture);
        static bool B(object o) => o != null && (o is bool b ? b : IsNum(o) ? D(o) != 0 : bool.TryParse(Str(o), out var r) && r);
        static string Str(object o) => o == null ? "" : Convert.ToString(o, CultureInfo.InvariantCulture);
        static int Compare(object a, object b) => IsNum(a) || IsNum(b) ? D(a).CompareTo(D(b)) : a is bool || b is bool ? B(a).CompareTo(B(b)) : string.CompareOrdinal(Str(a), Str(b));
    }

    /// <summary>Writes a document's pages to PDF, images and Excel.</summary>
    public static class DocumentWriter
    {
        public static void WritePdf(XtraReport report, string path, PdfExportOptions options)
        {
            using (var fs = File.Create(path)) WritePdf(report, fs, options);
        }

        public static void WritePdf(XtraReport report, Stream stream, PdfExportOptions options)
        {
            var doc = new PdfSharp.Pdf.PdfDocument();
            var o = options.DocumentOptions;
            doc.Info.Title = o.Title ?? ""; doc.Info.Author = o.Author ?? ""; doc.Info.Subject = o.Subject ?? ""; doc.Info.Keywords = o.Keywords ?? "";
            if (!string.IsNullOrEmpty(o.Application)) doc.Info.Creator = o.Application;
            // From the options, only the document info and the page range are read. Settings such
            // as password security, PDF/A compatibility and image quality are ignored, while
            // DevExpress applies them.
            foreach (var pg in PageRange(report.Pages, options.PageRange))
            {
                var pp = doc.AddPage();
                pp.Width = PdfSharp.Drawing.XUnit.FromInch(pg.PixelSize.Width / 96.0);
                pp.Height = PdfSharp.Drawing.XUnit.FromInch(pg.PixelSize.Height / 96.0);
                // Each page goes into the PDF as one full-page raster image at 96 pixels per inch,
                // so the file has no selectable or searchable text. DevExpress writes text and
                // lines as vector content.
                using (var gfx = PdfSharp.Drawing.XGraphics.FromPdfPage(pp))
                using (var ms = new MemoryStream(pg.PngBytes))
                using (var img = PdfSharp.Drawing.XImage.FromStream(ms))
                    gfx.DrawImage(img, 0, 0, pp.Width.Point, pp.Height.Point);
            }
            if (doc.PageCount == 0) doc.AddPage();
            doc.Save(stream, false);
        }

        /// <summary>One image file: the pages stacked one under another.</summary>
        public static void WriteImage(XtraReport report, string path, ImageExportOptions options)
        {
            var pages = PageRange(report.Pages, options.PageRange).ToList();
            int w = pages.Select(p => p.PixelSize.Width).DefaultIfEmpty(1).Max(), h = Math.Max(1, pages.Sum(p => p.PixelSize.Height));
            using (var bmp = new Bitmap(w, h))
            {
                using (var g = Graphics.FromImage(bmp))
                {
                    g.Clear(Color.White);
                    int y = 0;
                    foreach (var p in pages) { g.DrawImage(p.Image, 0, y, p.PixelSize.Width, p.PixelSize.Height); y += p.PixelSize.Height; }
                }
                var fmt = options.Format ?? ImageFormat.Png;
                string ext = Path.GetExtension(path).ToLowerInvariant();
                if (ext == ".jpg" || ext == ".jpeg") fmt = ImageFormat.Jpeg; else if (ext == ".bmp") fmt = ImageFormat.Bmp; else if (ext == ".gif") fmt = ImageFormat.Gif;
                bmp.Save(path, fmt);
            }
        }

        static IEnumerable<Page> PageRange(IList<Page> pages, string range)
        {
            if (string.IsNullOrWhiteSpace(range)) return pages;
            var idx = new SortedSet<int>();
            foreach (var part in range.Split(','))
            {
                var ab = part.Split('-');
                int a = int.Parse(ab[0].Trim()), b = ab.Length > 1 ? int.Parse(ab[1].Trim()) : a;
                for (int i = a; i <= b; i++) if (i >= 1 && i <= pages.Count) idx.Add(i - 1);
            }
            return idx.Select(i => pages[i]);
        }

        /// <summary>Excel: the text cells of the pages become sheet cells, by their row and column on the page
        /// (one sheet per page when pageByPage); each new sheet raises the printing system's XlSheetCreated.</summary>
        public static void WriteExcel(XtraReport report, string path, bool xlsx, XlExportOptionsBase options, bool pageByPage)
        {
            using (var book = new XlBook(xlsx))
            {
                var groups = pageByPage ? report.Pages.Select(p => new List<Page> { p }).ToList() : new List<List<Page>> { report.Pages.ToList() };
                int index = 0;
                foreach (var grp in groups)
                {
                    var e = new XlSheetCreatedEventArgs(index, string.IsNullOrEmpty(options.SheetName) ? "Sheet" : options.SheetName + (groups.Count > 1 ? (index + 1).ToString() : ""));
                    report.PrintingSystem.OnXlSheetCreated(e);
                    var sheet = book.AddSheet(e.SheetName);
                    sheet.ShowGridLines = options.ShowGridLines;
                    var cells = new List<PageCell>();
                    float offset = 0;
                    foreach (var pg in grp)
                    {
                        foreach (var c in pg.Cells) { var k = c; var b = k.Bounds; b.Y += offset; cells.Add(new PageCell { Bounds = b, Text = k.Text, Value = k.Value, XlsxFormat = k.XlsxFormat, Font = k.Font, ForeColor = k.ForeColor, BackColor = k.BackColor, Image = k.Image }); }
                        offset += pg.PixelSize.Height / 96f * pg.Dpi;
                    }
                    float dpi = grp.Count > 0 ? grp[0].Dpi : 100f;
                    var xs = cells.Select(c => (float)Math.Round(c.Bounds.X)).Distinct().OrderBy(v => v).ToList();
                    var ys = cells.Select(c => (float)Math.Round(c.Bounds.Y)).Distinct().OrderBy(v => v).ToList();
                    for (int i = 0; i + 1 < xs.Count; i++) sheet.SetColumnWidthPixels(i, (xs[i + 1] - xs[i]) / dpi * 96f);
                    if (xs.Count > 0) sheet.SetColumnWidthPixels(xs.Count - 1, cells.Where(c => Math.Round(c.Bounds.X) == xs[xs.Count - 1]).Max(c => c.Bounds.Width) / dpi * 96f);
                    for (int i = 0; i + 1 < ys.Count; i++) sheet.SetRowHeightPoints(i, (ys[i + 1] - ys[i]) / dpi * 72f);
                    foreach (var c in cells)
                    {
                        int col = xs.IndexOf((float)Math.Round(c.Bounds.X)), row = ys.IndexOf((float)Math.Round(c.Bounds.Y));
                        if (c.Image != null)
                        {
                            int col2 = Math.Max(col, xs.FindLastIndex(v => v < c.Bounds.Right - 0.5f)), row2 = Math.Max(row, ys.FindLastIndex(v => v < c.Bounds.Bottom - 0.5f));
                            sheet.InsertImage(c.Image, new XlCellRange(new XlCellPosition(col, row), new XlCellPosition(col2, row2)));
                            continue;
                        }
                        object v = c.Value ?? c.Text;
                        if (options.TextExportMode == TextExportMode.Value && c.Value == null && double.TryParse(c.Text, NumberStyles.Any, CultureInfo.CurrentCulture, out var d) && !string.IsNullOrEmpty(c.XlsxFormat)) v = d;
                        if (options.TextExportMode == TextExportMode.Text) v = c.Text;
                        sheet.SetValue(row, col, v, options.TextExportMode == TextExportMode.Value ? c.XlsxFormat : null, c.Font != null && c.Font.Bold, c.BackColor);
                    }
                    index++;
                }
                if (index == 0) book.AddSheet("Sheet1");
                book.Save(path);
            }
        }
    }

    /// <summary>An Excel workbook being written, saved as an Open XML (.xlsx) package whatever the file's extension,
    /// which is the form Excel and the suite's Excel stand-in open.</summary>
    public sealed class XlBook : IDisposable
    {
        internal readonly List<XlSheet> sheets = new List<XlSheet>();
        public XlBook(bool xlsx) { }
        public XlSheet AddSheet(string name)
        {
            string n = new string((name ?? "Sheet").Select(ch => "[]:*?/\\".IndexOf(ch) >= 0 ? '_' : ch).ToArray());
            if (n.Length == 0) n = "Sheet";
            if (n.Length > 31) n = n.Substring(0, 31);
            string u = n; int k = 2;
            while (sheets.Any(x => string.Equals(x.Name, u, StringComparison.OrdinalIgnoreCase))) { string sfx = " (" + k++ + ")"; u = (n.Length + sfx.Length > 31 ? n.Substring(0, 31 - sfx.Length) : n) + sfx; }
            var sh = new XlSheet(u); sheets.Add(sh); return sh;
        }
        public void Save(string path)
        {
            if (File.Exists(path)) File.Delete(path);
            using (var doc = OX.Packaging.SpreadsheetDocument.Create(path, OX.SpreadsheetDocumentType.Workbook))
            {
                var wb = doc.AddWorkbookPart();
                wb.Workbook = new S.Workbook();
                var styles = new StyleTable();
                var sheetsEl = wb.Workbook.AppendChild(new S.Sheets());
                uint id = 1;
                foreach (var sh in sheets.DefaultIfEmpty(new XlSheet("Sheet1")))
                {
                    var part = wb.AddNewPart<OX.Packaging.WorksheetPart>();
                    part.Worksheet = sh.Build(part, styles);
                    sheetsEl.AppendChild(new S.Sheet { Id = wb.GetIdOfPart(part), SheetId = id++, Name = sh.Name });
                }
                var sp = wb.AddNewPart<OX.Packaging.WorkbookStylesPart>();
                sp.Stylesheet = styles.Build();
                wb.Workbook.Save();
            }
        }
        public void Dispose() { sheets.Clear(); }

        /// <summary>Cell formats used: number format, bold, fill color; index 0 is the plain one.</summary>
        internal sealed class StyleTable
        {
            readonly List<(string fmt, bool bold, int fill)> formats = new List<(string, bool, int)> { (null, false, 0) };
            readonly List<Color> fills = new List<Color>();
            readonly List<string> numFmts = new List<string>();
            public uint Index(string fmt, bool bold, Color back)
            {
                int fill = 0;
                if (!back.IsEmpty && back.A > 0) { int f = fills.FindIndex(c => c.ToArgb() == back.ToArgb()); if (f < 0) { fills.Add(back); f = fills.Count - 1; } fill = f + 2; }
                var key = (string.IsNullOrEmpty(fmt) || fmt == "General" ? null : fmt, bold, fill);
                int i = formats.IndexOf(key);
                if (i < 0) { formats.Add(key); i = formats.Count - 1; if (key.Item1 != null && !numFmts.Contains(key.Item1)) numFmts.Add(key.Item1); }
                return (uint)i;
            }
            public S.Stylesheet Build()
            {
                var nf = new S.NumberingFormats(numFmts.Select((f, i) => new S.NumberingFormat { NumberFormatId = (uint)(164 + i), FormatCode = f }));
                nf.Count = (uint)numFmts.Count;
                // The sheet gets only a plain font and a bold font, so the family, size and colour
                // of report text are lost. DevExpress Excel export keeps them.
                var fonts = new S.Fonts(new S.Font(), new S.Font(new S.Bold())) { Count = 2 };
                var fillEls = new List<S.Fill> { new S.Fill(new S.PatternFill { PatternType = S.PatternValues.None }), new S.Fill(new S.PatternFill { PatternType = S.PatternValues.Gray125 }) };
                foreach (var c in fills) fillEls.Add(new S.Fill(new S.PatternFill(new S.ForegroundColor { Rgb = string.Format("FF{0:X2}{1:X2}{2:X2}", c.R, c.G, c.B) }) { PatternType = S.PatternValues.Solid }));
                var fillsEl = new S.Fills(fillEls) { Count = (uint)fillEls.Count };
                // The sheet has only one empty border entry, so control and table borders never
                // reach its cells, whereas DevExpress carries them into Excel exports.
                var borders = new S.Borders(new S.Border()) { Count = 1 };
                var xfs = new S.CellFormats(formats.Select(f => new S.CellFormat
                {
                    NumberFormatId = f.fmt == null ? 0u : (uint)(164 + numFmts.IndexOf(f.fmt)),
                    FontId = f.bold ? 1u : 0u, FillId = (uint)f.fill, BorderId = 0,
                    ApplyNumberFormat = f.fmt != null, ApplyFont = f.bold, ApplyFill = f.fill > 0
                })) { Count = (uint)formats.Count };
                var ss = new S.Stylesheet();
                if (numFmts.Count > 0) ss.Append(nf);
                ss.Append(fonts, fillsEl, borders, xfs);
                return ss;
            }
        }
    }

    /// <summary>One sheet: cells by row and column (0-based), merges, pictures, column widths and row heights.</summary>
    public sealed class XlSheet : IExportContext
    {
        readonly SortedDictionary<int, SortedDictionary<int, (object value, string fmt, bool bold, Color back)>> rows = new SortedDictionary<int, SortedDictionary<int, (object, string, bool, Color)>>();
        readonly Dictionary<int, double> colWidths = new Dictionary<int, double>();
        readonly Dictionary<int, double> rowHeights = new Dictionary<int, double>();
        readonly List<XlCellRange> merges = new List<XlCellRange>();
        readonly List<(byte[] png, XlCellRange range)> pictures = new List<(byte[], XlCellRange)>();
        internal XlSheet(string name) { Name = name; }
        public string Name { get; }
        public bool ShowGridLines { get; set; } = true;
        /// <summary>Writes a value: numbers, dates and booleans keep their type; the rest is text.</summary>
        public void SetValue(int row, int col, object value, string numberFormat = null, bool bold = false, Color back = default)
        {
            if (value is DateTime && string.IsNullOrEmpty(numberFormat)) numberFormat = "yyyy-mm-dd";
            if (!rows.TryGetValue(row, out var r)) rows[row] = r = new SortedDictionary<int, (object, string, bool, Color)>();
            r[col] = (value is DBNull ? null : value, numberFormat, bold, back);
        }
        public void SetColumnWidthPixels(int col, float px) => colWidths[col] = Math.Min(255, Math.Max(1, px / 7.0));
        public void SetRowHeightPoints(int row, float pt) => rowHeights[row] = Math.Max(1, Math.Min(409, pt));
        public void MergeCells(XlCellRange range) { if (range.TopLeft.Row != range.BottomRight.Row || range.TopLeft.Column != range.BottomRight.Column) merges.Add(range); }
        public void InsertImage(Image image, XlCellRange range)
        {
            using (var ms = new MemoryStream()) { using (var b = new Bitmap(image)) b.Save(ms, ImageFormat.Png); pictures.Add((ms.ToArray(), range)); }
        }

        static string Ref(int row, int col) { string s = ""; for (int c = col + 1; c > 0; c = (c - 1) / 26) s = (char)('A' + (c - 1) % 26) + s; return s + (row + 1); }

        internal S.Worksheet Build(OX.Packaging.WorksheetPart part, XlBook.StyleTable styles)
        {
            var ws = new S.Worksheet();
            ws.Append(new S.SheetViews(new S.SheetView { WorkbookViewId = 0, ShowGridLines = ShowGridLines }));
            if (colWidths.Count > 0) ws.Append(new S.Columns(colWidths.OrderBy(p => p.Key).Select(p => new S.Column { Min = (uint)p.Key + 1, Max = (uint)p.Key + 1, Width = p.Value, CustomWidth = true })));
            var data = new S.SheetData();
            foreach (var rk in rows.Keys.Union(rowHeights.Keys).OrderBy(k => k))
            {
                var row = new S.Row { RowIndex = (uint)rk + 1 };
                if (rowHeights.TryGetValue(rk, out var ht)) { row.Height = ht; row.CustomHeight = true; }
                if (rows.TryGetValue(rk, out var cells))
                    foreach (var cp in cells)
                    {
                        var (value, fmt, bold, back) = cp.Value;
                        var c = new S.Cell { CellReference = Ref(rk, cp.Key) };
                        switch (value)
                        {
                            case null: break;
                            case bool b: c.DataType = S.CellValues.Boolean; c.CellValue = new S.CellValue(b ? "1" : "0"); break;
                            case DateTime dt: c.CellValue = new S.CellValue(dt.ToOADate().ToString(CultureInfo.InvariantCulture)); break;
                            case string str: c.DataType = S.CellValues.InlineString; c.InlineString = new S.InlineString(new S.Text(str.Length > 32767 ? str.Substring(0, 32767) : str) { Space = OX.SpaceProcessingModeValues.Preserve }); break;
                            default:
                                if (value is IConvertible && value.GetType().IsPrimitive || value is decimal)
                                {
                                    double d = Convert.ToDouble(value, CultureInfo.InvariantCulture);
                                    if (double.IsNaN(d) || double.IsInfinity(d)) { c.DataType = S.CellValues.InlineString; c.InlineString = new S.InlineString(new S.Text(Convert.ToString(value, CultureInfo.CurrentCulture))); }
                                    else c.CellValue = new S.CellValue(d.ToString("R", CultureInfo.InvariantCulture));
                                }
                                else { c.DataType = S.CellValues.InlineString; c.InlineString = new S.InlineString(new S.Text(Convert.ToString(value, CultureInfo.CurrentCulture))); }
                                break;
                        }
                        uint st = styles.Index(fmt, bold, back);
                        if (st != 0) c.StyleIndex = st;
                        row.Append(c);
                    }
                data.Append(row);
            }
            ws.Append(data);
            if (merges.Count > 0) ws.Append(new S.MergeCells(merges.Select(m => new S.MergeCell { Reference = Ref(m.TopLeft.Row, m.TopLeft.Column) + ":" + Ref(m.BottomRight.Row, m.BottomRight.Column) })));
            if (pictures.Count > 0)
            {
                var dp = part.AddNewPart<OX.Packaging.DrawingsPart>();
                var wsd = new X.WorksheetDrawing();
                uint pid = 1;
                foreach (var (png, range) in pictures)
                {
                    var ip = dp.AddImagePart(OX.Packaging.ImagePartType.Png);
                    using (var ms = new MemoryStream(png)) ip.FeedData(ms);
                    string rid = dp.GetIdOfPart(ip);
                    var pic = new X.Picture(
                        new X.NonVisualPictureProperties(new X.NonVisualDrawingProperties { Id = pid, Name = "Picture " + pid }, new X.NonVisualPictureDrawingProperties(new A.PictureLocks { NoChangeAspect = true })),
                        new X.BlipFill(new A.Blip { Embed = rid }, new A.Stretch(new A.FillRectangle())),
                        new X.ShapeProperties(new A.Transform2D(new A.Offset { X = 0, Y = 0 }, new A.Extents { Cx = 0, Cy = 0 }), new A.PresetGeometry(new A.AdjustValueList()) { Preset = A.ShapeTypeValues.Rectangle }));
                    pid++;
                    wsd.Append(new X.TwoCellAnchor(
                        new X.FromMarker(new X.ColumnId(range.TopLeft.Column.ToString()), new X.ColumnOffset("0"), new X.RowId(range.TopLeft.Row.ToString()), new X.RowOffset("0")),
                        new X.ToMarker(new X.ColumnId((range.BottomRight.Column + 1).ToString()), new X.ColumnOffset("0"), new X.RowId((range.BottomRight.Row + 1).ToString()), new X.RowOffset("0")),
                        pic, new X.ClientData()));
                }
                dp.WorksheetDrawing = wsd;
                ws.Append(new S.Drawing { Id = part.GetIdOfPart(dp) });
            }
            return ws;
        }
    }
}
