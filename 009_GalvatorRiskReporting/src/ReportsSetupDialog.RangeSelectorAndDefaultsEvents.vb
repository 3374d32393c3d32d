' Declares the Excel range selector and gear drop-down button as event-bound fields, plus the two
' defaults events the dialog exposes through its report setup interface.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Partial Public Class ReportsSetupDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements Galvator.Risk.MainUI.IReportSetupDialog

    ''' <summary>
    ''' WithEvents lets Handles clauses anywhere in this partial class bind to these controls'
    ''' events.
    ''' </summary>
    Friend WithEvents ExcelTextRangeSelector As Galvator.DT.XLUtil.ExcelRangeSelectorControl
    Private WithEvents DXDropDownGearButton As DevExpress.XtraEditors.DropDownButton

    ''' <summary>
    ''' Both events implement interface members, so code holding only the interface can subscribe.
    ''' </summary>
    Public Event ResetSettingsToDefault As Galvator.Risk.MainUI.IReportSetupDialog.ResetSettingsToDefaultEventHandler Implements Galvator.Risk.MainUI.IReportSetupDialog.ResetSettingsToDefault
    Public Event SetSettingsToDefault As Galvator.Risk.MainUI.IReportSetupDialog.SetSettingsToDefaultEventHandler Implements Galvator.Risk.MainUI.IReportSetupDialog.SetSettingsToDefault

End Class
