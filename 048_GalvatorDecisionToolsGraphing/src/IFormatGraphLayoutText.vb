' Lets an implementer supply the text color and font to use for a given text layout region.
Imports System.Drawing

Imports System.Windows.Forms
Imports Galvator.DecisionTools.Graphing.Layout

Friend Interface IFormatGraphLayoutText

    Function GetFormattedTextColor(ByVal whichLayoutRegion As TextLayoutRegion) As Color

    Function GetFormattedTextFont(ByVal whichLayoutRegion As TextLayoutRegion) As Font

End Interface
