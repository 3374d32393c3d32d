''' <summary>
''' Declares the options dialog for the distribution artist. It exposes the curve name, format, date
''' mode, bounds and point count as properties, and copies its state in and out through a
''' DistributionArtistDialogConfiguration. It raises a ByRef close-confirmation event and a
''' date-mode toggle. Minimum and Maximum are strings, while NumberOfPoints is a Single.
''' </summary>
Public Interface IDistributionArtistOptionsDialog

#Region "Events"

    Event HandleDialogOK(ByRef actuallyCloseDialog As Boolean)
    Event ChangeDateFormat(ByVal IsDateMode As Boolean)

#End Region

#Region "Properties"

    Property DistributionName As String
    Property DistributionFormat As Galvator.Risk.Main.ArtistCurveFormat
    Property DateFormatting As Boolean
    Property Minimum As String
    Property Maximum As String
    Property NumberOfPoints As Single

#End Region

#Region "Public Methods"

    Sub UpdateDialogState(ByVal settings As DistributionArtistDialogConfiguration)
    Sub GetDialogState(ByVal settings As DistributionArtistDialogConfiguration)

#End Region

    ReadOnly Property Context As Galvator.Risk.Main.RiskContext

End Interface
