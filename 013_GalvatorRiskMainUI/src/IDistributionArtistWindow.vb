' Declares the contract for a window where a curve is drawn with the mouse. The draw pane's mouse
' events are forwarded as events. The handler redraws through BackgroundGraph, GraphBox_Cursor and
' GraphBox_Invalidate while tracking the interaction and selection state. Curve commands such as
' fit, write to cell and copy are raised as plain events.
Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Galvator.Risk.Main

Public Interface IDistributionArtistWindow

#Region "Events"

    ''' <summary>
    ''' setting is ByRef, so a handler may hand back a different configuration object, and the
    ''' raiser sees it after RaiseEvent.
    ''' </summary>
    Event DisplayArtistOptionsDialog(ByRef setting As DistributionArtistDialogConfiguration)
    Event UpdateArtistBackgroundImage(ByVal Width As Integer, ByVal Height As Integer)
    ''' <summary>
    ''' These three events pass the WinForms sender and MouseEventArgs through unchanged, so
    ''' handlers get the control-relative coordinates of the original mouse event.
    ''' </summary>
    Event DrawPane_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    Event DrawPane_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    Event DrawPane_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    Event UpdateWindowRequest()
    Event ChangeDistributionFormat(ByVal target As Galvator.Risk.Main.ArtistCurveFormat)
    Event WriteDistributionToCell()
    Event DrawNewCurve()
    Event FitCurve()
    Event CopyData()
#End Region

#Region "Properties"
    ReadOnly Property DialogConfiguration() As DistributionArtistDialogConfiguration
#End Region

#Region "Accessors"

    Property BackgroundGraph As Bitmap
    Property InteractionState() As DistributionArtistDialogConfiguration.InteractionState
    Property SelectionMode() As DistributionArtistDialogConfiguration.SelectionMode
    Property SelectionIndex() As Integer
    Property GraphDescriptionText As String
    Property GraphBox_Cursor As Cursor
    ReadOnly Property GraphBox_Width As Integer
    ReadOnly Property GraphBox_Height As Integer
    Property DataIsDegenerate As Boolean

#End Region

#Region "Methods"

    Sub UpdateDialogState()
    Sub GraphBox_Invalidate()
    Sub CopyGraph()

#End Region

End Interface
