Imports DevExpress.XtraEditors
Imports System.ComponentModel

''' <summary>
''' Marked as a toolbox item so the Windows Forms designer offers this control for placing on forms.
''' </summary>
<ToolboxItem(True)> _
Public Class PalUserControl
    Inherits XtraUserControl

    ''' <summary>
    ''' Both options default to True. This class only stores them.
    ''' </summary>
    Public Sub New()
        ' Set through the property setter, so any logic later added to the setter also runs during
        ' construction.
        AllowAutoTabIndices = True
        AllowAutoAcceleratorKeys = True
    End Sub

    ''' <summary>
    ''' A Boolean field starts as False, so the True default comes only from the constructor's
    ''' assignment.
    ''' </summary>
    Private _AllowAutoTabIndices As Boolean
    Public Property AllowAutoTabIndices As Boolean
        Get
            Return _AllowAutoTabIndices
        End Get
        Set(value As Boolean)
            _AllowAutoTabIndices = value
        End Set
    End Property

    Private _AllowAutoAcceleratorKeys As Boolean
    Public Property AllowAutoAcceleratorKeys As Boolean
        Get
            Return _AllowAutoAcceleratorKeys
        End Get
        Set(value As Boolean)
            _AllowAutoAcceleratorKeys = value
        End Set
    End Property

End Class
