// Stand-in for DevExpress skin painting (DevExpress.Skins skin elements, colorizer, painter) and SVG palettes (DevExpress.Utils.Design / .Svg).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using DevExpress.Utils.Drawing;

namespace DevExpress.Skins
{
    public enum SkinProductId { Common, Editors, Bars, Grid, Tab, Gantt, Ribbon, Docking }

    /// <summary>A named piece of a skin; without skin content it is drawn as a rounded, filled box of its color.</summary>
    public class SkinElement
    {
        internal SkinElement(string name) { Name = name; }
        public string Name { get; }
        public Color Color { get; set; } = SystemColors.Highlight;
        public Color BorderColor { get; set; } = SystemColors.ControlDark;
    }

    public partial class SkinManager
    {
        readonly Dictionary<string, Skin> productSkins = new Dictionary<string, Skin>();
        /// <summary>The skin of a product (control family) for a skin name.</summary>
        public Skin GetSkin(SkinProductId product, string skinName)
        {
            string key = product + "/" + GetSkin(skinName).SkinName;
            if (!productSkins.TryGetValue(key, out var s)) productSkins[key] = s = new Skin(key);
            return s;
        }
    }

    public partial class Skin
    {
        readonly Dictionary<string, SkinElement> elements = new Dictionary<string, SkinElement>();
        /// <summary>
        /// An element name that the skin does not define gives a new element with default colors
        /// here, and that element is kept for later calls; a DevExpress skin returns null for such
        /// a name.
        /// </summary>
        public SkinElement this[string elementName] { get { if (!elements.TryGetValue(elementName, out var e)) elements[elementName] = e = new SkinElement(elementName); return e; } }
    }

    public class SkinElementInfo : ObjectInfoArgs
    {
        public SkinElementInfo(SkinElement element) { Element = element; }
        public SkinElementInfo(SkinElement element, Rectangle bounds) : this(element) { Bounds = bounds; }
        public SkinElement Element { get; }
        public int ImageIndex { get; set; } = -1;
    }

    /// <summary>Tints skin elements with a color while it is alive (disposing it ends the tint).</summary>
    public sealed class SkinElementCustomColorizer : IDisposable
    {
        [ThreadStatic] static SkinElementCustomColorizer current;
        readonly SkinElementCustomColorizer previous;
        SkinElementCustomColorizer(Color c) { Color = c; previous = current; current = this; }
        public Color Color { get; }
        internal static Color? Active => current?.Color;
        public static SkinElementCustomColorizer CreateSkinElementColorizer(Color color, bool useDefault) => useDefault || color.IsEmpty ? null : new SkinElementCustomColorizer(color);
        public void Dispose() { if (current == this) current = previous; }
    }

    public class SkinElementPainter : ObjectPainter
    {
        public static SkinElementPainter Default { get; } = new SkinElementPainter();
        public override void DrawObject(ObjectInfoArgs e)
        {
            if (!(e is SkinElementInfo info) || e.Cache == null || e.Bounds.Width <= 0 || e.Bounds.Height <= 0) { base.DrawObject(e); return; }
            var fill = SkinElementCustomColorizer.Active ?? info.Element.Color;
            var r = e.Bounds; int rad = Math.Min(4, Math.Min(r.Width, r.Height) / 2);
            using (var path = new GraphicsPath())
            {
                if (rad < 1) path.AddRectangle(r);
                else { path.AddArc(r.X, r.Y, 2 * rad, 2 * rad, 180, 90); path.AddArc(r.Right - 2 * rad, r.Y, 2 * rad, 2 * rad, 270, 90); path.AddArc(r.Right - 2 * rad, r.Bottom - 2 * rad, 2 * rad, 2 * rad, 0, 90); path.AddArc(r.X, r.Bottom - 2 * rad, 2 * rad, 2 * rad, 90, 90); path.CloseFigure(); }
                using (var b = new SolidBrush(fill)) e.Cache.Graphics.FillPath(b, path);
                using (var p = new Pen(ControlPaint.Dark(fill))) e.Cache.Graphics.DrawPath(p, path);
            }
        }
        static class ControlPaint { public static Color Dark(Color c) => Color.FromArgb(c.A, c.R * 3 / 4, c.G * 3 / 4, c.B * 3 / 4); }
    }
}

namespace DevExpress.Utils.Design
{
    /// <summary>Colors an SVG image is drawn with.</summary>
    public interface ISvgPaletteProvider
    {
        bool Disabled { get; }
    }
}

namespace DevExpress.Utils.Svg
{
    public static class SvgPaletteHelper
    {
        class Palette : Design.ISvgPaletteProvider { public bool Disabled { get; set; } }
        /// <summary>The palette for a look-and-feel and state (a disabled state draws images grayed).</summary>
        public static Design.ISvgPaletteProvider GetSvgPalette(LookAndFeel.UserLookAndFeel lookAndFeel, ObjectState state) => new Palette { Disabled = (state & ObjectState.Disabled) != 0 };
    }
}
