Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Public Class ResultGraphWindow

#Region " Construction "

    ''' <summary> Constructor </summary>
    Public Sub New()
        InitializeControls()
    End Sub

    ''' <summary> Constructor </summary>
    Public Sub New(p_Context As RiskContext, p_ResultWindowConfiguration As ResultWindowConfiguration)
        MyBase.New(p_Context, p_ResultWindowConfiguration)
        InitializeControls()
    End Sub

    ''' <summary> Initialize all custom controls. Typically called from form constructors. </summary>
    Private Sub InitializeControls()
        InitializeComponent()
        ' Must follow InitializeComponent, which creates GraphCtrl, so both constructors get this
        ' width.
        GraphCtrl.SplitterWidth(True) = 175
    End Sub

#End Region

#Region " Export Menu Override "

    ''' <summary>
    ''' Override the menu display to insert standard menu options related to the Graph Control
    ''' </summary>
    ''' <param name="p_Menu">The parent menu</param>
    Protected Overrides Sub OnExportMenuShowing(p_Menu As DevExpress.XtraBars.BarItemLinkCollection)
        ' MyBase.OnExportMenuShowing is not called, so the menu holds only the graph control's
        ' options.
        GraphCtrl.ConstructStandardExportMenu(p_Menu, False)
    End Sub

#End Region

End Class
