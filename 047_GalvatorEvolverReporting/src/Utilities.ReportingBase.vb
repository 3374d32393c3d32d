' The report helpers build on DT.Reporting's shared ones (progress window, graph picture boxes), as the Risk report's do.
Partial Public Class Utilities
    Inherits DT.Reporting.Utilities
End Class
