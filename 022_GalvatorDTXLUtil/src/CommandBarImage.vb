' Pairs a command bar button picture with the mask image that sets its transparency.
Imports Galvator

Friend Structure CommandBarImage
    Public Property Picture As stdole.IPictureDisp
    Public Property Mask As stdole.IPictureDisp
End Structure
