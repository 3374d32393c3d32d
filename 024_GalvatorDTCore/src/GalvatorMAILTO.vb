''' <summary>E-mail addresses WebUtil.GetMAILTO resolves.</summary>
Public Enum GalvatorMAILTO
    Support = 0
    AcademicSales
    BetaFeedback
    BetaTest
    Sales
    SupportRequest
End Enum
