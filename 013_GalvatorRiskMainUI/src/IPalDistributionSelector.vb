' Lets a distribution picker report category changes, selection changes and the final choice as
' events. Its owner can set or read the view, category, prompt and selected distribution, which is
' identified by function name.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main.RiskFunctions

''' -----------------------------------------------------------------------------
''' Project	 : GalvatorRiskMainUI
''' <summary>
''' Defines required interface to a distribution selection "dialog". 
''' </summary>
''' -----------------------------------------------------------------------------
Public Interface IPalDistributionSelector

#Region "Events"

    Event SelectedCategoryChanged(ByVal p_Category As Category)

    ''' <summary>
    ''' Both this event and DistributionChoiceMade carry the distribution's function name as a
    ''' String, not an object.
    ''' </summary>
    Event SelectedDistributionChanged(ByVal p_FunctionName As String)

    Event DistributionChoiceMade(ByVal p_FunctionName As String)

#End Region

#Region "Properties"

    ''' <summary>
    ''' These enums are nested in the interface, so outside code refers to them as
    ''' IPalDistributionSelector.DisplayView and IPalDistributionSelector.FavoritesAction.
    ''' </summary>
    Enum DisplayView
        Grid
        Details
        List
    End Enum

    Enum FavoritesAction
        None
        Add
        Remove
        ''' <summary>
        ''' The brackets are needed because Default is a Visual Basic keyword.
        ''' </summary>
        [Default]
    End Enum

    Property View() As DisplayView

    Property SelectedCategory() As Category

    Property Prompt() As String

    Property SelectedDistribution() As String

    ReadOnly Property CurrentFavoritesAction() As FavoritesAction

#End Region

#Region "Methods"

    Sub AddSelectionToFavorites()

    Sub RemoveSelectionFromFavorites()

    ''' <summary>
    ''' Takes one FavoritesAction value, the same enum that CurrentFavoritesAction reports.
    ''' </summary>
    Sub PeformFavoritesAction(ByVal p_Action As FavoritesAction)

#End Region

End Interface
