// Stand-in for DevExpress DevExpress.Data.Filtering, DevExpress.Utils.Drawing header painters and DevExpress.XtraBars.Bar: the base types the grid and report stand-ins need.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace DevExpress.Data.Filtering
{
    public enum BinaryOperatorType { Equal, NotEqual, Greater, Less, LessOrEqual, GreaterOrEqual, Like }
    public enum GroupOperatorType { And, Or }

    /// <summary>A filter expression: [Field] op 'value' terms joined by And/Or.</summary>
    public abstract class CriteriaOperator
    {
        public static CriteriaOperator And(IEnumerable<CriteriaOperator> operands) => Group(GroupOperatorType.And, operands);
        public static CriteriaOperator Or(IEnumerable<CriteriaOperator> operands) => Group(GroupOperatorType.Or, operands);
        public static CriteriaOperator And(params CriteriaOperator[] operands) => Group(GroupOperatorType.And, operands);
        public static CriteriaOperator Or(params CriteriaOperator[] operands) => Group(GroupOperatorType.Or, operands);
        static CriteriaOperator Group(GroupOperatorType t, IEnumerable<CriteriaOperator> ops)
        {
            var list = ops.Where(o => !ReferenceEquals(o, null)).ToList();
            return list.Count == 0 ? null : list.Count == 1 ? list[0] : new GroupOperator(t, list);
        }
        /// <summary>Reads "[A] = 'x' And [B] &lt;&gt; 2" style text.</summary>
        public static CriteriaOperator Parse(string text)
        {
            if (string.IsNullOrWhiteSpace(text)) return null;
            // Unlike the DevExpress parser, which reads the full criteria language (functions,
            // Like, In, Between and more), this stub only splits on top-level " Or " and then "
            // And ", and reads simple [Field] op value comparisons, throwing FormatException on
            // anything else.
            foreach (var (word, type) in new[] { (" Or ", GroupOperatorType.Or), (" And ", GroupOperatorType.And) })
            {
                var parts = Split(text, word);
                if (parts.Count > 1) return new GroupOperator(type, parts.Select(Parse));
            }
            text = text.Trim();
            if (text.StartsWith("(") && text.EndsWith(")")) return Parse(text.Substring(1, text.Length - 2));
            foreach (var (op, type) in new[] { ("<>", BinaryOperatorType.NotEqual), (">=", BinaryOperatorType.GreaterOrEqual), ("<=", BinaryOperatorType.LessOrEqual), ("=", BinaryOperatorType.Equal), (">", BinaryOperatorType.Greater), ("<", BinaryOperatorType.Less) })
            {
                int i = text.IndexOf(op, StringComparison.Ordinal);
                if (i <= 0) continue;
                string left = text.Substring(0, i).Trim().Trim('[', ']'), right = text.Substring(i + op.Length).Trim();
                // Every unquoted number becomes a double here, whereas DevExpress keeps integer
                // literals such as 2 as Int32.
                object value = right.StartsWith("'") ? right.Trim('\'').Replace("''", "'") : double.TryParse(right, NumberStyles.Any, CultureInfo.InvariantCulture, out var d) ? (object)d : right;
                return new BinaryOperator(left, value, type);
            }
            throw new FormatException("Cannot read the filter: " + text);
        }
        static List<string> Split(string s, string word)
        {
            var res = new List<string>(); int depth = 0, start = 0; bool quote = false;
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if (c == '\'') quote = !quote;
                else if (!quote && c == '(') depth++;
                else if (!quote && c == ')') depth--;
                else if (!quote && depth == 0 && string.Compare(s, i, word, 0, word.Length, StringComparison.OrdinalIgnoreCase) == 0) { res.Add(s.Substring(start, i - start)); start = i + word.Length; i += word.Length - 1; }
            }
            res.Add(s.Substring(start));
            return res;
        }
        public static string ToString(CriteriaOperator op) => op?.ToString() ?? "";
    }

    public class OperandProperty : CriteriaOperator
    {
        public OperandProperty(string propertyName) { PropertyName = propertyName; }
        public string PropertyName { get; set; }
        public override string ToString() => "[" + PropertyName + "]";
    }

    public class OperandValue : CriteriaOperator
    {
        public OperandValue(object value) { Value = value; }
        public object Value { get; set; }
        public override string ToString() => Value is string s ? "'" + s.Replace("'", "''") + "'" : Convert.ToString(Value, CultureInfo.InvariantCulture);
    }

    public class BinaryOperator : CriteriaOperator
    {
        public BinaryOperator(string propertyName, object value, BinaryOperatorType type) : this(new OperandProperty(propertyName), new OperandValue(value), type) { }
        public BinaryOperator(string propertyName, object value) : this(propertyName, value, BinaryOperatorType.Equal) { }
        public BinaryOperator(CriteriaOperator left, CriteriaOperator right, BinaryOperatorType type) { LeftOperand = left; RightOperand = right; OperatorType = type; }
        public CriteriaOperator LeftOperand { get; set; }
        public CriteriaOperator RightOperand { get; set; }
        public BinaryOperatorType OperatorType { get; set; }
        static readonly string[] Signs = { "=", "<>", ">", "<", "<=", ">=", "Like" };
        public override string ToString() => LeftOperand + " " + Signs[(int)OperatorType] + " " + RightOperand;
    }

    public class CriteriaOperatorCollection : List<CriteriaOperator> { }

    public class GroupOperator : CriteriaOperator
    {
        public GroupOperator(GroupOperatorType type, IEnumerable<CriteriaOperator> operands) { OperatorType = type; Operands.AddRange(operands); }
        public GroupOperator(GroupOperatorType type, params CriteriaOperator[] operands) : this(type, (IEnumerable<CriteriaOperator>)operands) { }
        public GroupOperatorType OperatorType { get; set; }
        public CriteriaOperatorCollection Operands { get; } = new CriteriaOperatorCollection();
        public override string ToString() => string.Join(OperatorType == GroupOperatorType.And ? " And " : " Or ", Operands.Select(o => o is GroupOperator ? "(" + o + ")" : o.ToString()));
    }
}

namespace DevExpress.Utils.Drawing
{
    /// <summary>A header element (column or band header): caption, caption bounds and inner elements.</summary>
    public class HeaderObjectInfoArgs : ObjectInfoArgs
    {
        public string Caption { get; set; } = "";
        public System.Drawing.Rectangle CaptionRect { get; set; }
        public DrawElementInfoCollection InnerElements { get; } = new DrawElementInfoCollection();
    }

    /// <summary>The sort arrow of a column header.</summary>
    public class SortedShapeObjectInfoArgs : ObjectInfoArgs { }
    /// <summary>An image (glyph) drawn in a column header.</summary>
    public class GlyphElementInfoArgs : ObjectInfoArgs { }
    public class DrawElementInfoCollection : List<DrawElementInfo>
    {
        /// <summary>The first element whose info is of the given type (Nothing when none).</summary>
        public DrawElementInfo Find(Type infoType) => this.FirstOrDefault(e => infoType.IsInstanceOfType(e.ElementInfo));
    }
    public class DrawElementInfo
    {
        public DrawElementInfo() { }
        public DrawElementInfo(ObjectPainter painter, ObjectInfoArgs info) { ElementPainter = painter; ElementInfo = info; }
        public ObjectPainter ElementPainter { get; set; }
        public ObjectInfoArgs ElementInfo { get; set; }
        public bool Visible { get; set; } = true;
    }

    /// <summary>Draws an element: the base draws its bounds as a flat button-like frame.</summary>
    public class ObjectPainter
    {
        public virtual void DrawObject(ObjectInfoArgs e)
        {
            if (e?.Cache == null || e.Bounds.IsEmpty) return;
            var g = e.Cache.Graphics;
            g.FillRectangle((e.State & ObjectState.Pressed) != 0 ? System.Drawing.SystemBrushes.ControlDark : System.Drawing.SystemBrushes.Control, e.Bounds);
            g.DrawRectangle(System.Drawing.SystemPens.ControlDark, e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1);
        }
        public static void DrawObject(GraphicsCache cache, ObjectPainter painter, ObjectInfoArgs e)
        {
            if (painter == null || e == null) return;
            var old = e.Cache; e.Cache = cache;
            try { painter.DrawObject(e); } finally { e.Cache = old; }
        }
    }
}

namespace DevExpress.XtraBars
{
    public class BarOptions
    {
        public bool AllowQuickCustomization { get; set; } = true;
        public bool DrawDragBorder { get; set; } = true;
        public bool UseWholeRow { get; set; }
        public bool MultiLine { get; set; }
        public bool DrawBorder { get; set; } = true;
    }

    /// <summary>A toolbar or status bar: its name, dock place and options (the base of the print preview's status bar).</summary>
    public class Bar : System.ComponentModel.Component
    {
        public Bar() { }
        public Bar(BarManager manager) { Manager = manager; }
        public Bar(BarManager manager, string name) : this(manager) { BarName = name; Text = name; }
        public BarManager Manager { get; set; }
        public string BarName { get; set; } = "";
        public string Text { get; set; } = "";
        public BarCanDockStyle CanDockStyle { get; set; } = BarCanDockStyle.All;
        public BarDockStyle DockStyle { get; set; } = BarDockStyle.Top;
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public bool Visible { get; set; } = true;
        public BarOptions OptionsBar { get; } = new BarOptions();
        public override string ToString() => BarName;
    }
}
