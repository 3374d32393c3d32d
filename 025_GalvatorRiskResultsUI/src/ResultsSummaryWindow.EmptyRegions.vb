Imports System.ComponentModel.Design
Imports System.Windows
Imports System.Windows.Forms
Imports Galvator.Risk.MainUI

Partial Public Class ResultsSummaryWindow
    Inherits ResultGridWindow
    Implements MainUI.IResultsSummaryWindow


#Region " Window Operations "

#End Region


#Region " Public Events "

#End Region ' Public Events

End Class
