' Holds the RiskContext given at construction, passes it to the base class, and exposes it
' read-only, with both constructors running InitializeComponent.
Imports Galvator.Risk.Main

Public Class BaseResultsDialog

    ''' <summary>
    ''' This constructor leaves _Context unset, so Context returns Nothing.
    ''' </summary>
    Public Sub New()
        InitializeControls()
    End Sub

    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)
        _Context = p_Context

        InitializeControls()
    End Sub

    Private Sub InitializeControls()
        InitializeComponent()

    End Sub

    Private _Context As RiskContext
    Public ReadOnly Property Context As RiskContext
        Get
            Return _Context
        End Get
    End Property

End Class
