// Stand-in for DevExpress format-condition rules (DevExpress.XtraEditors.FormatCondition*) and DevExpress.XtraEditors.DXErrorProvider: settings objects that grids evaluate and draw.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace DevExpress.XtraEditors
{
    public enum FormatConditionComparisonType { Greater, GreaterOrEqual }
    public enum FormatConditionValueType { Automatic, Number, Percent }

    public class FormatConditionIconSetIcon
    {
        public string PredefinedName { get; set; }
        public Image Icon { get; set; }
        public decimal Value { get; set; }
        public FormatConditionComparisonType ValueComparison { get; set; }
        /// <summary>Whether a value reaches this icon's threshold.</summary>
        public bool Matches(decimal v) => ValueComparison == FormatConditionComparisonType.Greater ? v > Value : v >= Value;
    }

    public class FormatConditionIconSet
    {
        public string Name { get; set; }
        public string CategoryName { get; set; }
        public FormatConditionValueType ValueType { get; set; }
        public List<FormatConditionIconSetIcon> Icons { get; } = new List<FormatConditionIconSetIcon>();
        /// <summary>The icon for a value: the one with the highest threshold the value reaches.</summary>
        public FormatConditionIconSetIcon GetIcon(decimal value)
        {
            FormatConditionIconSetIcon best = null;
            foreach (var i in Icons) if (i.Matches(value) && (best == null || i.Value > best.Value)) best = i;
            return best;
        }
    }

    public abstract class FormatConditionRuleBase { }
    public class FormatConditionRuleIconSet : FormatConditionRuleBase
    {
        public FormatConditionIconSet IconSet { get; set; }
    }
}

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public enum ErrorType { None, Default, Information, Warning, Critical, User1, User2, User3, User4, User5, User6, User7, User8, User9 }

    public static class DXErrorProvider
    {
        static readonly Dictionary<ErrorType, Image> icons = new Dictionary<ErrorType, Image>();
        /// <summary>A 16x16 icon for the error type (drawn from the system icons).</summary>
        public static Image GetErrorIconInternal(ErrorType type)
        {
            if (type == ErrorType.None) return null;
            if (icons.TryGetValue(type, out var img)) return img;
            var ico = type == ErrorType.Information ? SystemIcons.Information : type == ErrorType.Warning ? SystemIcons.Warning : SystemIcons.Error;
            var bmp = new Bitmap(16, 16);
            using (var g = Graphics.FromImage(bmp)) g.DrawIcon(ico, new Rectangle(0, 0, 16, 16));
            return icons[type] = bmp;
        }
    }
}
