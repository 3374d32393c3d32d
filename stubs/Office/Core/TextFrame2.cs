// Stand-in for the Office drawing text and effect formats (Microsoft.Office.Core TextFrame2, TextRange2, Font2, FillFormat,
// GlowFormat): what is set is kept and read back.
namespace Microsoft.Office.Core
{
    public interface ColorFormat { int RGB { get; set; } }
    public interface FillFormat { ColorFormat ForeColor { get; } MsoTriState Visible { get; set; } }
    public interface GlowFormat { float Radius { get; set; } ColorFormat Color { get; } }
    public interface Font2 { FillFormat Fill { get; } float Size { get; set; } MsoTriState Bold { get; set; } }
    public interface TextRange2
    {
        string Text { get; set; }
        Font2 Font { get; }
        TextRange2 Characters(int Start = -1, int Length = -1);
        TextRange2 InsertChartField(MsoChartFieldType ChartFieldType, string Formula = "", int Position = -1);
    }
    public interface TextFrame2
    {
        TextRange2 TextRange { get; }
        MsoTriState WordWrap { get; set; }
        MsoAutoSize AutoSize { get; set; }
        float MarginTop { get; set; }
        float MarginLeft { get; set; }
        float MarginRight { get; set; }
        float MarginBottom { get; set; }
    }

    public class ColorFormatClass : ColorFormat { public int RGB { get; set; } }
    public class FillFormatClass : FillFormat
    {
        public ColorFormat ForeColor { get; } = new ColorFormatClass();
        public MsoTriState Visible { get; set; } = MsoTriState.msoTrue;
    }
    public class GlowFormatClass : GlowFormat
    {
        public float Radius { get; set; }
        public ColorFormat Color { get; } = new ColorFormatClass();
    }
    public class Font2Class : Font2
    {
        public FillFormat Fill { get; } = new FillFormatClass();
        public float Size { get; set; } = 11;
        public MsoTriState Bold { get; set; }
    }

    /// <summary>A run of a text frame's text; a chart field keeps its range formula where it was inserted.</summary>
    public class TextRange2Class : TextRange2
    {
        readonly TextFrame2Class m_Frame; readonly int m_Start, m_Length;
        internal TextRange2Class(TextFrame2Class frame, int start, int length) { m_Frame = frame; m_Start = start; m_Length = length; }
        /// <summary>
        /// Each range gets its own new Font2Class, so a setting here neither formats the text nor
        /// shows through another range over the same characters, unlike Office, where a range's
        /// Font formats those characters.
        /// </summary>
        public Font2 Font { get; } = new Font2Class();
        int From => System.Math.Min(m_Start, m_Frame.Text.Length);
        int Count => m_Length < 0 ? m_Frame.Text.Length - From : System.Math.Min(m_Length, m_Frame.Text.Length - From);
        public string Text
        {
            get => m_Frame.Text.Substring(From, Count);
            set => m_Frame.Text = m_Frame.Text.Substring(0, From) + value + m_Frame.Text.Substring(From + Count);
        }
        public TextRange2 Characters(int Start = -1, int Length = -1) =>
            new TextRange2Class(m_Frame, From + (Start < 1 ? 0 : Start - 1), Length);
        /// <summary>
        /// Unlike Office, which shows the field's value in the text, this stub leaves the text
        /// unchanged and only records position, type and formula in the frame's Fields.
        /// </summary>
        public TextRange2 InsertChartField(MsoChartFieldType ChartFieldType, string Formula = "", int Position = -1)
        {
            int at = Position < 0 ? From + Count : From + System.Math.Min(Position, Count);
            m_Frame.Fields.Add(System.Tuple.Create(at, ChartFieldType, Formula));
            return new TextRange2Class(m_Frame, at, 0);
        }
    }

    /// <summary>A shape's text frame; a shape that also shows its text another way passes where the text is kept.</summary>
    public class TextFrame2Class : TextFrame2
    {
        readonly System.Func<string> m_Get; readonly System.Action<string> m_Set; string m_Text = "";
        public TextFrame2Class() { m_Get = () => m_Text; m_Set = t => m_Text = t; }
        public TextFrame2Class(System.Func<string> getText, System.Action<string> setText) { m_Get = getText; m_Set = setText; }
        internal string Text { get => m_Get() ?? ""; set => m_Set(value); }
        internal readonly System.Collections.Generic.List<System.Tuple<int, MsoChartFieldType, string>> Fields = new System.Collections.Generic.List<System.Tuple<int, MsoChartFieldType, string>>();
        public TextRange2 TextRange => new TextRange2Class(this, 0, -1);
        public MsoTriState WordWrap { get; set; } = MsoTriState.msoTrue;
        public MsoAutoSize AutoSize { get; set; } = MsoAutoSize.msoAutoSizeNone;
        public float MarginTop { get; set; } = 3.6f;
        public float MarginLeft { get; set; } = 7.2f;
        public float MarginRight { get; set; } = 7.2f;
        public float MarginBottom { get; set; } = 3.6f;
    }
}
