''' <summary>
''' Button set of the update dialog; the value is the number of days a postpone lasts, which the
''' dialog shows in the postpone description (the postpone stores today + 30).
''' </summary>
Public Enum DialogButtonState
    DownloadAndPostpone = 30
End Enum
