Imports PDT = Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.DT.ParseExcelFormulas
Imports XLParseUtility = Galvator.DT.ParseExcelFormulas.ParseUtility
Imports Main = Galvator.Risk.Main
Imports MainUI = Galvator.Risk.MainUI
Imports ResultsUI = Galvator.Risk.ResultsUI
Imports Galvator.DT.CoreUI.GalvatorConstants
Imports System.Threading
Imports System.Drawing.Printing
Imports DevExpress.XtraBars
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraTab
Imports DevExpress.Pdf.Native.BouncyCastle.Asn1
Imports Galvator.DT.Reporting
Imports DevExpress.XtraPrinting
Imports Publisher = DevExpress.XtraPrinting.Displayer
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports System.Drawing.Design
Imports Galvator.DT.Core.Localization
Imports DevExpress.Pdf.Native
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports Main_dni = Galvator.Risk.Main_dni
Imports DevExpress.Utils.Svg
Imports DevExpress.Spreadsheet.Model
Imports MainUI_dni = Galvator.Risk.MainUI_dni
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports System.ComponentModel
Imports DevExpress.Utils.DragDrop
Imports System.Data.SqlTypes
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraGrid.Helpers
Imports Galvator.DT.Graphing.GraphingUtil

#Region "MAIN CLASS: DefineCopulaDialog"
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class DefineCopulaDialog : Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IDefineCopulaDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when the designer adds no components, so it is checked first.
        ' When disposing is False the call comes from the finalizer, and managed objects must not
        ' be touched then.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base dialog must release its own resources on both the Dispose and the finalizer
        ' paths, so this call sits outside the If.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DXGridViewWeights As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXDropDownButtonEdit As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXBehaviorManagerCoefficients As DevExpress.Utils.Behaviors.BehaviorManager
    Friend WithEvents DXDragDropEventsCoefficients As DevExpress.Utils.DragDrop.DragDropEvents

#Region "CONSTANTS"
    ''' <summary>
    ''' Because this is a Const, the value is fixed at compile time and shared by every instance of
    ''' the dialog.
    ''' </summary>
    Private Const NUM_DISPLAY_SAMPLES As Integer = 1000
#End Region

#Region "CLASS VARIABLES"
    ''' <summary>
    ''' keeps track of correlation strings for display in the Command Window
    ''' </summary>
    Private m_CorrelationStringServer As StringServer

    ''' <summary>
    ''' 	references back to the active context
    ''' </summary>
    Private m_RiskContext As Main.RiskContext

    ''' <summary>
    ''' the definition the dialog was opened on; written over by WriteNewCorrelationDefinitionToModel
    ''' </summary>
    Private m_SourceDefinition As Main.CorrelationDefinition

    ''' <summary>
    ''' MESSAGE AS IT SHOULD BE DISPLAYED UPON SHOWING OF DIALOG FORMS
    ''' </summary>
    Private m_DeferredTextMessage As String

    ''' <summary>
    ''' 	keeps track of the dialog's last-known correlation method when launching
    ''' 	Define Correlations
    ''' </summary>
    Private m_DialogCorrelationMethod As Main.CorrelationMethod

    ''' <summary>
    ''' 	keeps track of what types of correlated functions are defined at present
    ''' </summary>
    Private m_TypeOfCorrelatedFunctions As Main.TypeOfCorrelatedFunctions

    ''' <summary>
    ''' holds a reference to the last grid view that we worked with when
    ''' right clicking had occurred
    ''' </summary>
    Private m_ActiveView As DialogView

    ''' <summary>
    ''' holds the last known instance view (correlation, distribution assignment,
    ''' or transformation
    ''' </summary>
    Private m_DisplayInstance As Main.CorrelationAttachmentInstance

    ''' <summary>
    ''' keeps track of the validation state for the copula
    ''' </summary>
    Private m_ValidationState As CopulaValidationState

    ''' <summary>
    ''' holds the current copula type
    ''' </summary>
    Private m_CopulaType As CopulaType

    ''' <summary>
    ''' holds the standard parameter value for the current copula type
    ''' </summary>
    Private m_CopulaStdParameter As Double


    ''' <summary>
    ''' holds the number of dimensions
    ''' </summary>
    Private m_NumDimensions As Integer

    ''' <summary>
    ''' holds a reference to the matrix
    ''' </summary>
    Private m_MatrixValues(,) As Double

    ''' <summary>
    ''' holds a reference to the weight matrix
    ''' </summary>
    Private m_AdjustmentWeightValues(,) As Double

    ''' <summary>
    ''' holds the raw data referred to for empirically defined copulas
    ''' </summary>
    Private m_EmpiricalRawCopulaSamples(,) As Double

    ''' <summary>
    ''' keeps track of whether the dialog is "dirty" or not
    ''' </summary>
    Private m_DirtyState As DirtyState

    '	a few variables to keep track of whether we are hiding the PalComboEditDisplayInstance 
    '	and PalTLPLabelDisplayInstance windows
    ''' <summary>
    ''' default location for the PalComboEditDisplayInstance control
    ''' </summary>
    Private m_PalComboEditDisplayInstanceDefaultLocation As Point

    ''' <summary>
    ''' default location of the PalTLPLabelDisplayInstance
    ''' </summary>
    Private m_PalTLPLabelDisplayInstanceDefaultLocation As Point

    ''' <summary>
    ''' prevents PropertyChanged events from occurring while populating
    ''' control values with their internal value
    ''' </summary>
    Private m_PreventEvents As Boolean

    ''' <summary>
    ''' keeps track of whether adjustment weights are in use
    ''' </summary>
    Private m_UseWeights As Boolean

#Region "SPECIAL REQUIREMENTS FOR ENTRY OF COEFFICIENTS AND WEIGHTS"
    '	we put these values into an array so that coefficients and weights can be handled together
    '	in a generic manner

    ''' <summary>
    ''' keeps track of the grid headers for our grid
    ''' </summary>
    Private m_GridHeaders_MultiLine As String()
    ''' <summary>
    ''' This array is declared without bounds, so it is Nothing until it is assigned. Guard against
    ''' that before indexing it.
    ''' </summary>
    Private m_GridHeaders_SingleLine As String()

    ''' <summary>
    ''' keeps track of the coefficient and weight matrix managers
    ''' </summary>
    Private m_CoefficientMatrixManagers() As DisplayTextManager
    ''' <summary>
    ''' Like the coefficient managers, this array is Nothing until it is assigned. Keeping the
    ''' coefficient and weight managers as parallel arrays is what lets both matrices be handled
    ''' generically.
    ''' </summary>
    Private m_WeightMatrixManagers() As DisplayTextManager

    ''' <summary>
    ''' special requirement to keep a flag so that when user clicks within
    ''' the image grid, spin button stays behind
    ''' </summary>
    Private m_CoefficientEditorFocusState As ActiveEditorState

    ''' <summary>
    ''' keeps track of the cell address of the spinned object
    ''' </summary>
    Private m_CoefficientEditorRow, m_CoefficientEditorColumn As Integer

    ''' <summary>
    ''' Keeps track of the original value (sometimes empty) that we have, so we 
    ''' know when and where the edit box has been altered
    ''' </summary>
    Private m_OriginalSpinEditCoefficientValue As Decimal

    ''' <summary>
    ''' gives us a chance to eat up a click within the Image Grid so that the
    ''' text editor area is activated instead
    ''' </summary>
    Private m_NumberOfImageGridClicksToEat As Integer

#End Region

#End Region

#Region "READ/WRITE PROPERTIES"

#Region "MENU GENERATORS"

#End Region

#Region "MENU ITEMS"

    ''' <summary>
    ''' This is a plain field rather than WithEvents, so any handler for its check changes must be
    ''' attached with AddHandler and cannot use a Handles clause.
    ''' </summary>
    Private m_MenuItemUseWeights As DXMenuCheckItem

#End Region

#End Region

#Region "VARIABLES VISIBLE TO CALLING FUNCTIONS, BUT UNABLE TO SET/GET THROUGH THE INTERFACE"

    ''' <summary>
    ''' A class-level Dim is Private, so this field can be reached from any part of this partial
    ''' class but not from outside it. It stays Nothing until it is assigned.
    ''' </summary>
    Dim m_NameOfNewInstance As String

    ''' <summary>
    ''' 	used to keep track of the correlation enabled state. If we set this before
    ''' 	initializing the dialog, this is the correlation enabled state that is 
    ''' 	initially put into the dialog
    ''' </summary>
    Dim m_CorrelationEnabledState As Main.CorrelationEnabledState

#End Region

#Region "EVENTS"


#End Region

End Class
#End Region
