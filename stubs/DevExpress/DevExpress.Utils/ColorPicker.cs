// Stand-in for DevExpress DevExpress.XtraEditors.ColorPick.Picker (the "More Colors" dialog of ColorPickEdit), built on the stand-in editors.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors
{
    public class ColorPickDialogShowingEventArgs : EventArgs
    {
        public ColorPickDialogShowingEventArgs(Form form) { Form = form; }
        public Form Form { get; }
    }
    public delegate void ColorPickDialogShowingEventHandler(object sender, ColorPickDialogShowingEventArgs e);
}

namespace DevExpress.XtraEditors.ColorPick.Picker
{
    /// <summary>Picks a color in hue/saturation/brightness: a 2-D field of two components and a slider for the third
    /// (chosen with the Hue/Sat/Bright radio group), or by typed red, green, blue (and alpha) values.</summary>
    public class FrmColorPicker : XtraForm
    {
        readonly XtraTab.XtraTabControl tabs = new XtraTab.XtraTabControl { Dock = DockStyle.Top, Height = 250 };
        readonly PictureBox field = new PictureBox { Location = new Point(8, 8), Size = new Size(160, 160), BorderStyle = BorderStyle.FixedSingle };
        readonly TrackBar slider = new TrackBar { Location = new Point(176, 4), Orientation = Orientation.Vertical, Height = 168, Maximum = 360, TickStyle = TickStyle.None };
        readonly RadioGroup mode = new RadioGroup { Location = new Point(230, 8), Size = new Size(90, 80) };
        readonly SpinEdit[] rgba = new SpinEdit[4];
        readonly PanelControl preview = new PanelControl { Location = new Point(330, 8), Size = new Size(60, 40) };
        readonly SimpleButton ok = new SimpleButton { Text = "OK", DialogResult = DialogResult.OK };
        readonly SimpleButton cancel = new SimpleButton { Text = "Cancel", DialogResult = DialogResult.Cancel };
        double h, s, v = 1; int alpha = 255; bool sync;
        public FrmColorPicker(Color color, bool allowTransparency)
        {
            Text = "Select Color"; FormBorderStyle = FormBorderStyle.FixedDialog; MaximizeBox = MinimizeBox = false; ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent; ClientSize = new Size(410, 290);
            var page = new XtraTab.XtraTabPage("Custom");
            mode.Properties.Items.AddRange(new[] { new RadioGroupItem(0, "Hue"), new RadioGroupItem(1, "Sat"), new RadioGroupItem(2, "Bright") });
            mode.EditValue = 0;
            mode.EditValueChanged += (o, e) => { slider.Maximum = Mode == 0 ? 360 : 100; ShowColor(); };
            string[] names = { "Red", "Green", "Blue", "Alpha" };
            for (int i = 0; i < 4; i++)
            {
                var l = new LabelControl { Text = names[i], Location = new Point(230, 100 + i * 26) };
                var sp = rgba[i] = new SpinEdit { Location = new Point(280, 96 + i * 26), Width = 60 };
                sp.Properties.MinValue = 0; sp.Properties.MaxValue = 255; sp.Properties.IsFloatValue = false;
                sp.EditValueChanged += (o, e) => { if (!sync) FromRgb(); };
                page.Controls.Add(l); page.Controls.Add(sp);
                if (i == 3) l.Visible = sp.Visible = allowTransparency;
            }
            field.MouseDown += (o, e) => PickField(e.Location);
            field.MouseMove += (o, e) => { if (e.Button == MouseButtons.Left) PickField(e.Location); };
            slider.ValueChanged += (o, e) => { if (sync) return; double t = slider.Value / (double)slider.Maximum; if (Mode == 0) h = t * 360; else if (Mode == 1) s = t; else v = t; ShowColor(); };
            page.Controls.AddRange(new Control[] { field, slider, mode, preview });
            tabs.TabPages.Add(page);
            ok.SetBounds(240, 258, 75, 23); cancel.SetBounds(325, 258, 75, 23);
            Controls.Add(tabs); Controls.Add(ok); Controls.Add(cancel);
            AcceptButton = ok; CancelButton = cancel;
            Color = color;
        }
        int Mode => mode.SelectedIndex < 0 ? 0 : mode.SelectedIndex;
        public Color Color
        {
            get => FromHsv(h, s, v, alpha);
            set { alpha = value.A; h = value.GetHue(); double max = Math.Max(value.R, Math.Max(value.G, value.B)) / 255.0, min = Math.Min(value.R, Math.Min(value.G, value.B)) / 255.0; v = max; s = max == 0 ? 0 : (max - min) / max; ShowColor(); }
        }
        static Color FromHsv(double hue, double sat, double val, int a)
        {
            double c = val * sat, x = c * (1 - Math.Abs(hue / 60 % 2 - 1)), m = val - c, r, g, b;
            int sector = (int)(hue / 60) % 6;
            switch (sector) { case 0: r = c; g = x; b = 0; break; case 1: r = x; g = c; b = 0; break; case 2: r = 0; g = c; b = x; break; case 3: r = 0; g = x; b = c; break; case 4: r = x; g = 0; b = c; break; default: r = c; g = 0; b = x; break; }
            return Color.FromArgb(a, (int)Math.Round((r + m) * 255), (int)Math.Round((g + m) * 255), (int)Math.Round((b + m) * 255));
        }
        /// <summary>The two components the field shows for the current mode, at a field point.</summary>
        void PickField(Point p)
        {
            double fx = Math.Max(0, Math.Min(1, p.X / (double)field.Width)), fy = 1 - Math.Max(0, Math.Min(1, p.Y / (double)field.Height));
            if (Mode == 0) { s = fx; v = fy; } else if (Mode == 1) { h = fx * 360; v = fy; } else { h = fx * 360; s = fy; }
            ShowColor();
        }
        void FromRgb()
        {
            var c = Color.FromArgb((int)rgba[3].Value, (int)rgba[0].Value, (int)rgba[1].Value, (int)rgba[2].Value);
            sync = true; Color = c; sync = false; ShowColor();
        }
        void ShowColor()
        {
            var c = Color;
            preview.Appearance.BackColor = c;
            bool was = sync; sync = true;
            rgba[0].Value = c.R; rgba[1].Value = c.G; rgba[2].Value = c.B; rgba[3].Value = c.A;
            slider.Value = (int)Math.Round((Mode == 0 ? h / 360 : Mode == 1 ? s : v) * slider.Maximum);
            sync = was;
            int w = 80, hh = 80;
            var bmp = new Bitmap(w, hh);
            for (int y = 0; y < hh; y++)
                for (int x = 0; x < w; x++)
                {
                    double fx = x / (double)(w - 1), fy = 1 - y / (double)(hh - 1);
                    bmp.SetPixel(x, y, Mode == 0 ? FromHsv(h, fx, fy, 255) : Mode == 1 ? FromHsv(fx * 359.9, s, fy, 255) : FromHsv(fx * 359.9, fy, v, 255));
                }
            var old = field.Image; field.SizeMode = PictureBoxSizeMode.StretchImage; field.Image = bmp; old?.Dispose();
        }
    }
}
