// Stand-in for the Office core interop enums (Microsoft.Office.Core, office.dll); values as Office defines them.
namespace Microsoft.Office.Core
{
    /// <summary>
    /// Only msoTrue and msoFalse; Office's MsoTriState also has msoCTrue, msoTriStateToggle and
    /// msoTriStateMixed.
    /// </summary>
    public enum MsoTriState { msoTrue = -1, msoFalse = 0 }
    public enum MsoAutoSize { msoAutoSizeNone = 0, msoAutoSizeShapeToFitText = 1 }
    public enum MsoButtonState { msoButtonUp = 0, msoButtonDown = -1 }
    public enum MsoChartFieldType { msoChartFieldRange = 7 }
    public enum MsoControlType { msoControlButton = 1, msoControlPopup = 10 }
    public enum MsoGradientStyle { msoGradientMixed = -2, msoGradientHorizontal = 1, msoGradientVertical = 2, msoGradientDiagonalUp = 3, msoGradientDiagonalDown = 4, msoGradientFromCorner = 5, msoGradientFromTitle = 6, msoGradientFromCenter = 7 }
    public enum MsoPatternType { msoPattern70Percent = 9, msoPattern75Percent = 10 }
    public enum MsoTextOrientation { msoTextOrientationHorizontal = 1 }
    public enum MsoThemeColorIndex { msoThemeColorAccent1 = 5, msoThemeColorAccent2 = 6, msoThemeColorAccent3 = 7, msoThemeColorAccent4 = 8, msoThemeColorAccent5 = 9, msoThemeColorAccent6 = 10 }
}
