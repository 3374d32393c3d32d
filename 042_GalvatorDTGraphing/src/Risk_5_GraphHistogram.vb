' Declares one private integer constant, visible across all parts of this partial module.
Option Explicit On

Imports System.Windows.Forms

Imports Galvator.DT.Core
Imports DevExpress.XtraCharts

Partial Friend Module Risk_5_GraphHistogram
    Private Const NUM_FILL_BARS As Integer = 250
End Module
