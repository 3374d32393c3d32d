// Stand-in for DevExpress DevExpress.LookAndFeel and DevExpress.Skins (look-and-feel settings, skin registry).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, Skin }

    public static class SkinStyle
    {
        public const string Office2016Colorful = "Office 2016 Colorful";
        public const string Office2019Colorful = "Office 2019 Colorful";
        public const string Basic = "Basic";
    }

    public static class DXSkinColors
    {
        public static class ForeColors
        {
            public static Color ControlText => SystemColors.ControlText;
            public static Color WindowText => SystemColors.WindowText;
            public static Color DisabledText => SystemColors.GrayText;
            public static Color Critical => Color.Red;
            public static Color Warning => Color.DarkOrange;
        }
        public static class FillColors
        {
            public static Color Primary => SystemColors.Highlight;
            public static Color Danger => Color.Red;
        }
    }

    /// <summary>Look-and-feel settings; an object either follows the default settings or its own.</summary>
    public class UserLookAndFeel
    {
        static readonly UserLookAndFeel def = new UserLookAndFeel(null);
        public static UserLookAndFeel Default => def;
        readonly object owner;
        LookAndFeelStyle style = LookAndFeelStyle.Skin;
        string skinName = Skins.SkinManager.DefaultSkinName;
        bool xp;
        public UserLookAndFeel(object owner) { this.owner = owner; }
        public event EventHandler StyleChanged;
        public object Owner => owner;
        public bool UseDefaultLookAndFeel { get; set; } = true;
        public UserLookAndFeel ActiveLookAndFeel => UseDefaultLookAndFeel && this != def ? def : this;
        public LookAndFeelStyle Style { get => style; set { style = value; UseDefaultLookAndFeel = false; Changed(); } }
        public bool UseWindowsXPTheme { get => xp; set { xp = value; UseDefaultLookAndFeel = false; Changed(); } }
        public string SkinName { get => skinName; set => SetSkinStyle(value); }
        public LookAndFeelStyle ActiveStyle => ActiveLookAndFeel.style;
        public string ActiveSkinName => ActiveLookAndFeel.skinName;
        /// <summary>Selects a registered skin; a name no registered skin has keeps the default skin.</summary>
        public void SetSkinStyle(string name)
        {
            skinName = Skins.SkinManager.Default.IsRegistered(name) ? name : Skins.SkinManager.DefaultSkinName;
            style = LookAndFeelStyle.Skin; UseDefaultLookAndFeel = false; Changed();
        }
        public void SetFlatStyle() { Style = LookAndFeelStyle.Flat; }
        public void SetDefaultStyle() { UseDefaultLookAndFeel = true; Changed(); }
        public void Assign(UserLookAndFeel o) { style = o.style; skinName = o.skinName; xp = o.xp; UseDefaultLookAndFeel = o.UseDefaultLookAndFeel; Changed(); }
        public void Reset() { UseDefaultLookAndFeel = true; Changed(); }
        void Changed() { StyleChanged?.Invoke(this, EventArgs.Empty); }
    }

    public class DefaultLookAndFeel : System.ComponentModel.Component
    {
        public UserLookAndFeel LookAndFeel => UserLookAndFeel.Default;
    }
}

namespace DevExpress.Skins
{
    /// <summary>The registry of skins; a skin assembly declares its skins through public String() SkinInfo* properties
    /// (name, description) of types in namespace DevExpress.UserSkins.</summary>
    public partial class SkinManager
    {
        public const string DefaultSkinName = "DevExpress Style";
        static readonly SkinManager def = new SkinManager();
        public static SkinManager Default => def;
        readonly Dictionary<string, SkinContainer> skins = new Dictionary<string, SkinContainer>(StringComparer.OrdinalIgnoreCase);
        SkinManager() { skins[DefaultSkinName] = new SkinContainer(DefaultSkinName, "", null); }
        public IEnumerable<SkinContainer> Skins => skins.Values;
        public bool IsRegistered(string name) { return name != null && skins.ContainsKey(name); }
        public SkinContainer GetSkin(string name) { return name != null && skins.TryGetValue(name, out var s) ? s : skins[DefaultSkinName]; }
        /// <summary>
        /// Empty in this stub, so skins never reach form title bars and borders; in DevExpress this
        /// call turns on skinning of forms.
        /// </summary>
        public static void EnableFormSkins() { }

        /// <summary>Registers every skin the assembly declares; returns how many it found.</summary>
        public int RegisterAssembly(Assembly asm)
        {
            if (asm == null) throw new ArgumentNullException(nameof(asm));
            int n = 0;
            foreach (var t in asm.GetExportedTypes())
            {
                if (t.Namespace != "DevExpress.UserSkins" || t.IsAbstract || t.GetConstructor(Type.EmptyTypes) == null) continue;
                object inst = null;
                foreach (var p in t.GetProperties(BindingFlags.Public | BindingFlags.Instance))
                {
                    if (!p.Name.StartsWith("SkinInfo", StringComparison.Ordinal) || p.PropertyType != typeof(string[])) continue;
                    inst = inst ?? Activator.CreateInstance(t);
                    var info = (string[])p.GetValue(inst, null);
                    if (info == null || info.Length == 0 || string.IsNullOrEmpty(info[0])) continue;
                    skins[info[0]] = new SkinContainer(info[0], info.Length > 1 ? info[1] : "", asm);
                    n++;
                }
            }
            return n;
        }
    }

    public class SkinContainer
    {
        internal SkinContainer(string name, string description, Assembly source) { SkinName = name; Description = description; Source = source; }
        public string SkinName { get; }
        public string Description { get; }
        public Assembly Source { get; }
    }

    /// <summary>Named colors of a skin; a skin without content of its own gives the system colors.</summary>
    public class SkinColors
    {
        readonly Dictionary<string, Color> custom = new Dictionary<string, Color>(StringComparer.OrdinalIgnoreCase);
        public Color GetColor(string name)
        {
            if (custom.TryGetValue(name, out var c)) return c;
            return Enum.TryParse(name, true, out KnownColor k) ? Color.FromKnownColor(k) : Color.Empty;
        }
        public Color this[string name] { get => GetColor(name); set => custom[name] = value; }
    }

    public partial class Skin
    {
        internal Skin(string name) { Name = name; }
        public string Name { get; }
        public SkinColors Colors { get; } = new SkinColors();
    }

    public static class CommonSkins
    {
        static readonly Dictionary<string, Skin> cache = new Dictionary<string, Skin>();
        public static Skin GetSkin(LookAndFeel.UserLookAndFeel lf)
        {
            string n = (lf ?? LookAndFeel.UserLookAndFeel.Default).ActiveSkinName;
            if (!cache.TryGetValue(n, out var s)) cache[n] = s = new Skin(n);
            return s;
        }
    }
}
