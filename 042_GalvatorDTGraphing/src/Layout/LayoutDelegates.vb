Namespace Layout

    ''' <summary>
    ''' Handles the request to display a context menu.
    ''' </summary>
    Public Delegate Sub DisplayContextMenuEventHandler(sender As Object, ea As DisplayContextMenuEventArgs)

    ''' <summary>
    ''' Handles the notification that an interaction is being released.
    ''' </summary>
    Public Delegate Sub InteractionBeingReleasedEventHandler(sender As Object, ea As InteractionBeingReleasedEventArgs)

    ''' <summary>
    ''' Handles a mouse action.
    ''' </summary>
    Public Delegate Sub MouseActionEventHandler(sender As Object, ea As MouseActionEventArgs)

    ''' <summary>
    ''' Handles the notification that multi-values have changed.
    ''' </summary>
    Public Delegate Sub MultiValuesChangedEventHandler(sender As Object, ea As MultiValuesChangedEventArgs)

    ''' <summary>
    ''' Handles the notification that a text has changed.
    ''' </summary>
    Public Delegate Sub TextChangedEventHandler(sender As Object, ea As TextChangedEventArgs)

    ''' <summary>
    ''' Identifies the orientation of a text.
    ''' </summary>
    Public Enum TextOrientation
        ''' <summary>
        ''' Horizontal is 0, so a text whose orientation was never set is horizontal. VerticalUp is
        ''' the only rotated value.
        ''' </summary>
        Horizontal = 0
        VerticalUp = 1
    End Enum

End Namespace
