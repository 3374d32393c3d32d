Namespace Layout

#Region " Event Delegates "

    ''' <summary>
    ''' Type of event raised by TestAreaLayout when the mouse is moved, clicked,
    ''' or released in the plot area.
    ''' </summary>
    ''' <param name="sender">The EnhancedGraphBase.PlotArea who sent this event.</param>
    ''' <param name="ea">MouseActionEventArgs.</param>
    Public Delegate Sub MouseActionEventHandler(ByVal sender As Object, ByVal ea As MouseActionEventArgs)

    ''' <summary>
    ''' Type of event raised by a layout when it's requesting that a shortcut
    ''' context menu be displayed.
    ''' </summary>
    ''' <param name="sender">The EnhancedGraphBase.PlotArea who sent this event.</param>
    ''' <param name="ea">DisplayContextMenuEventArgs.</param>
    Public Delegate Sub DisplayContextMenuEventHandler(ByVal sender As Object, ByVal ea As DisplayContextMenuEventArgs)

    ''' <summary>
    ''' Type of event raised when a layout has been added, moved, or had its 
    ''' layout property changed.
    ''' </summary>
    ''' <param name="sender">The EnhancedGraphBase.PlotArea who sent this event.</param>
    ''' <param name="ea">InteractionBeingReleasedEventArgs.</param>
    Public Delegate Sub InteractionBeingReleasedEventHandler(ByVal sender As Object, ByVal ea As InteractionBeingReleasedEventArgs)

    ''' <summary>
    ''' Type of event raised when the OffsetableTextLayoutRegion for the title, legend, 
    ''' delimiter or axis labels is edited and looses focus.
    ''' </summary>
    ''' <param name="sender">The EnhancedGraphBase.PlotArea who sent this event.</param>
    ''' <param name="ea">TextChangedEventArgs.</param>
    Public Delegate Sub TextChangedEventHandler(ByVal sender As Object, ByVal ea As TextChangedEventArgs)

#End Region

End Namespace
