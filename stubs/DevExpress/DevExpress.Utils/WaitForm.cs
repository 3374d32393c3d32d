// Stand-in for DevExpress DevExpress.XtraWaitForm (the progress panel: an animated wait indicator with caption and description).
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.Utils.Animation
{
    public enum WaitingAnimatorType { Default, Line, Ring, Bar }
}

namespace DevExpress.XtraWaitForm
{
    /// <summary>A spinning ring with a caption and a description beside it.</summary>
    public class ProgressPanel : XtraEditors.BaseStyleControl
    {
        readonly Timer timer = new Timer { Interval = 80 };
        int frame; string caption = "Please Wait", description = "Loading ...";
        public ProgressPanel()
        {
            timer.Tick += (s, e) => { frame = (frame + 1) % 12; Invalidate(); };
            SetStyle(ControlStyles.Selectable, false);
            BackColor = Color.Transparent;
        }
        public string Caption { get => caption; set { caption = value; Invalidate(); } }
        public string Description { get => description; set { description = value; Invalidate(); } }
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDescription { get; } = new AppearanceObject();
        public bool ShowCaption { get; set; } = true;
        public bool ShowDescription { get; set; } = true;
        /// <summary>
        /// WaitAnimationType, AutoHeight, AutoWidth and ContentAlignment are only stored in this
        /// stub, and OnPaint always draws the same twelve-dot ring with the text left-aligned after
        /// it. The DevExpress panel picks its indicator from WaitAnimationType and sizes and aligns
        /// its content from the other three.
        /// </summary>
        public bool AutoHeight { get; set; }
        public bool AutoWidth { get; set; }
        public ContentAlignment ContentAlignment { get; set; } = ContentAlignment.MiddleLeft;
        public Utils.Animation.WaitingAnimatorType WaitAnimationType { get; set; }
        public int AnimationSpeed { get => 1000 / timer.Interval; set => timer.Interval = Math.Max(10, 1000 / Math.Max(1, value)); }
        protected override void OnVisibleChanged(EventArgs e) { base.OnVisibleChanged(e); timer.Enabled = Visible; }
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); timer.Enabled = Visible; }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int d = Math.Min(Height - 8, 32), cx = 4 + d / 2, cy = Height / 2;
            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            for (int i = 0; i < 12; i++)
            {
                double a = (i * 30 - 90) * Math.PI / 180;
                int alpha = 40 + 215 * ((i - frame + 12) % 12) / 11;
                using (var b = new SolidBrush(Color.FromArgb(255 - alpha + 40 > 255 ? 255 : 255 - alpha + 40, SystemColors.Highlight)))
                    e.Graphics.FillEllipse(b, (float)(cx + Math.Cos(a) * d / 2.6 - 2.5), (float)(cy + Math.Sin(a) * d / 2.6 - 2.5), 5, 5);
            }
            var x = 8 + d;
            var capFont = AppearanceCaption.Options.UseFont ? AppearanceCaption.Font : new Font(Font.FontFamily, Font.Size + 2);
            var desFont = AppearanceDescription.Options.UseFont ? AppearanceDescription.Font : Font;
            var fore = Appearance.Options.UseForeColor ? Appearance.ForeColor : SystemColors.ControlText;
            int h1 = ShowCaption ? capFont.Height : 0, h2 = ShowDescription ? desFont.Height : 0, y = cy - (h1 + h2) / 2;
            if (ShowCaption) TextRenderer.DrawText(e.Graphics, caption, capFont, new Point(x, y), fore);
            if (ShowDescription) TextRenderer.DrawText(e.Graphics, description, desFont, new Point(x, y + h1), fore);
        }
        protected override void Dispose(bool disposing) { if (disposing) timer.Dispose(); base.Dispose(disposing); }
    }
}
