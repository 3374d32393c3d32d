Partial Public Class PredictApiClient

    ' Request settings of the Predict web API.
    Private Const PREDICT_BASE_PATH As String = "api"
    Private Const ATRISK_API_VERSION_TEXT As String = "X-Api-Version"
    Private Const ATRISK_API_VERSION As String = "1"
    Private Const MEDIA_TYPE_OCTETSTREAM As String = "application/octet-stream"

End Class
