Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Registrator
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports System.Drawing
Imports System.ComponentModel
Imports Galvator.DT.CoreUI.WinFormUtil

''' <summary>
''' Class that defines a custom edit with a drop-down button that allows the
''' user to pick from a collection of simulations.
''' </summary>
<DevExpress.XtraEditors.Registrator.UserRepositoryItem("RegisterCustomEditSimulationSelector")>
Public Class RepositoryItemCustomEditSimulationSelector
    Inherits DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit
    ''' <summary>
    ''' Constant for displaying in the designer and registering
    ''' </summary>
    Public Const CustomEditName As String = "CustomEditSimulationSelector"

    '-----------------------------------------------------------------------------------------
    ' m_ShowCustomButton stores value for the ShowCustomButton property. 
    ' The property's value is changed in the editor's property grid, and also in code
    '-----------------------------------------------------------------------------------------
    Private m_ShowCustomButton As Boolean = False

    '-------------------------------------------------------------------------------------------
    '   Constructors
    '-------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Register the repository item and editor when the repository item class is loaded
    ''' </summary>
    Shared Sub New()
        ' The shared constructor registers the editor the first time this type is touched, so
        ' the designer and the repository can resolve CustomEditName before any instance
        ' exists.
        RegisterCustomEditSimulationSelector()
    End Sub

    ''' <summary>
    ''' Default Constuctor
    ''' </summary>
    Public Sub New()
    End Sub

    '-------------------------------------------------------------------------------------------
    '   Properties
    '-------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Return the name for this control
    ''' </summary>
    Public Overrides ReadOnly Property EditorTypeName As String
        Get
            ' This name must match the one passed to EditorClassInfo, because that
            ' registration ties the editor, the repository item and the painter together by
            ' name.
            Return CustomEditName
        End Get
    End Property

    ''' <summary>
    ''' Set a value indicating whether or not the button is visible at the top
    ''' of the pop-up grid
    ''' </summary>
    <DefaultValue(False)>
    Public Property ShowCustomButton As Boolean
        Get
            Return m_ShowCustomButton
        End Get
        Set(ByVal Value As Boolean)
            ' The value is read only in the popup form's constructor, so a change affects only
            ' popup forms created after it.
            If Not m_ShowCustomButton = Value Then
                m_ShowCustomButton = Value
            End If
        End Set
    End Property

    '-------------------------------------------------------------------------------------------
    '   Public Methods
    '-------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Add the custom SimulationSelector control to the Registrator's list of editors
    ''' </summary>
    Public Shared Sub RegisterCustomEditSimulationSelector()
        ' No toolbox image is supplied for the registration.
        Dim imgLogo As Image = Nothing

        ' The view info and painter are the popup-container pair, which fits the checked combo
        ' box this editor derives from.
        EditorRegistrationInfo.Default.Editors.Add(
            New EditorClassInfo(
                CustomEditName,
                GetType(CustomEditSimulationSelector),
                GetType(RepositoryItemCustomEditSimulationSelector),
                GetType(PopupContainerEditViewInfo),
                New ButtonEditPainter(),
                True,
                imgLogo))
    End Sub

    ''' <summary>
    ''' Copy the properties from an existing RepositoryItemCustomEditSimulationSelector to this one
    ''' </summary>
    ''' <param name="item">Object to copy from</param>
    Public Overrides Sub Assign(ByVal item As DevExpress.XtraEditors.Repository.RepositoryItem)
        ' BeginUpdate and EndUpdate group the copied properties into a single change
        ' notification, and Finally runs EndUpdate even if the base Assign throws, so the item
        ' is not left in update mode.
        BeginUpdate()
        Try
            MyBase.Assign(item)
            Dim source As RepositoryItemCustomEditSimulationSelector = TryCast(item, RepositoryItemCustomEditSimulationSelector)
            If source IsNot Nothing Then m_ShowCustomButton = source.ShowCustomButton
        Finally
            EndUpdate()
        End Try
    End Sub
End Class

''' <summary>
''' Subclass of CheckedComboBoxEdit to define custom controls
''' </summary>
<System.ComponentModel.ToolboxItem(True)>
Public Class CustomEditSimulationSelector
    Inherits DevExpress.XtraEditors.CheckedComboBoxEdit

    ''' <summary>
    ''' Statically ensure proper registration of editors.
    ''' </summary>
    Shared Sub New()
        ' The editor type also registers itself, so the registration is in place whichever of
        ' the two types is touched first.
        RepositoryItemCustomEditSimulationSelector.RegisterCustomEditSimulationSelector()
    End Sub

    '-------------------------------------------------------------------------------------------
    '   Constructors
    '-------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
    End Sub

    '-------------------------------------------------------------------------------------------
    '   Properties
    '-------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Get the editor's repository item properties
    ''' </summary>
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)>
    Public Shadows ReadOnly Property Properties As RepositoryItemCustomEditSimulationSelector
        Get
            ' Shadows gives callers the derived repository type. TryCast yields Nothing
            ' instead of throwing when the item is of another type, and CreatePopupForm uses
            ' the result without checking it.
            Return TryCast(MyBase.Properties, RepositoryItemCustomEditSimulationSelector)
        End Get
    End Property

    ''' <summary>
    ''' Returns the name of this control
    ''' </summary>
    Public Overrides ReadOnly Property EditorTypeName As String
        Get
            ' This returns the same constant as the repository item, so the editor and its
            ' item resolve to one registration.
            Return RepositoryItemCustomEditSimulationSelector.CustomEditName
        End Get
    End Property

    '-------------------------------------------------------------------------------------------
    '   Protected Methods
    '-------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Create the pop-up form
    ''' </summary>
    Protected Overrides Function CreatePopupForm() As DevExpress.XtraEditors.Popup.PopupBaseForm
        ' Without a popup control there is nothing to host, so no form is built.
        If Properties.PopupControl Is Nothing Then Return Nothing

        ' The owner is passed in so the form can read ShowCustomButton from this editor's
        ' Properties.
        Return New CustomEditSimulationSelectorPopupForm(Me)
    End Function
End Class

''' <summary>
''' Subclass of CheckedPopupContainerForm to add the "custom button" that allows
''' the user to choose simulations based on the chosen percentile
''' </summary>
Public Class CustomEditSimulationSelectorPopupForm
    Inherits DevExpress.XtraEditors.Popup.CheckedPopupContainerForm

    ' Pops up a DropDown that allows the customer to choose simulations based on percentile
    Private m_CustomButton As DropDownButton = Nothing

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="ownerEdit">The edit control that owns this form</param>
    Public Sub New(ownerEdit As CustomEditSimulationSelector)
        ' The base form must exist before the button can be parented to it.
        MyBase.New(ownerEdit)
        ' If the client wants the custom button, we create it here and lay
        ' it on the top of the popup form
        If ownerEdit.Properties.ShowCustomButton Then
            ' When ShowCustomButton is False, m_CustomButton stays Nothing and CustomButton
            ' returns Nothing, so callers must check for it.
            m_CustomButton = New DropDownButton()
            m_CustomButton.Parent = Me
            m_CustomButton.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
            m_CustomButton.Text = "Select"
            ' 52 by 22 is the starting size, and AutoSize then lets the button grow to fit its
            ' text.
            m_CustomButton.Size = New Size(52, 22)
            m_CustomButton.AutoSize = True
        End If
    End Sub

    ''' <summary>
    ''' Get the custom button for the popup form 
    ''' </summary>
    Public ReadOnly Property CustomButton As DropDownButton
        Get
            ' This is Nothing when ShowCustomButton was False at the time the form was
            ' constructed.
            Return m_CustomButton
        End Get
    End Property

    ''' <summary>
    ''' Calculate the placement of the custom edit's control's buttons
    ''' </summary>
    Protected Overrides Sub UpdateControlPositionsCore()
        ' The base call lays out the size bar and the OK button first, and the custom button's
        ' position is taken from their rectangles.
        MyBase.UpdateControlPositionsCore()

        UpdateCustomButtonPosition()
    End Sub

    ''' <summary>
    ''' Place and size the custom button
    ''' </summary>
    Private Sub UpdateCustomButtonPosition()
        If m_CustomButton Is Nothing Then Return

        DPIScaleFactor(Me, False)
        ' The button sits 3 scaled units right of the size bar's left edge, on the OK button's
        ' row. For example, with SizeBarRect.X = 10 and a factor of 1.5, CInt(14.5) rounds to
        ' even and gives 14. The cast throws if ViewInfo is not the sizeable form view info.
        m_CustomButton.SetBounds(CInt(CType(ViewInfo, DevExpress.XtraEditors.Popup.SimplePopupBaseSizeableFormViewInfo).SizeBarRect.X + 3 * DPIScaleFactor(Me, False)),
            ViewInfo.OkButtonRect.Y, m_CustomButton.Width, m_CustomButton.Height)
    End Sub
End Class
