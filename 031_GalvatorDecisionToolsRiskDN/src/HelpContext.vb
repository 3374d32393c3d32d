''' <summary>
''' Help topic IDs for windows and dialogs; zero means no topic, and the values are not listed in
''' numeric order.
''' </summary>
Friend Enum HelpContext
    NoContext = 0
    CopulaDefinitionWindow_GridView = 5000
    CopulaDefinitionWindow_AttachementEditor = 5001
    DataViewerOptionsDialog = 5100
    DataViewerWindow = 5101
    CopulaFitDialog = 5002
    CopulaFitResults = 5003
End Enum
