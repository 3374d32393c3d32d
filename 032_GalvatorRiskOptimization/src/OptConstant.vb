''' <summary>
''' Codes the optimizer passes to EvLib for adjustable-cell settings.
''' </summary>
Public Class OptConstant

    ''' <summary>
    ''' Schedule constraint terms, as the codes EvLib's schedule constraints take (SCH_WITH = 1 ... SCH_AFTER = 8).
    ''' </summary>
    Public Enum ScheduleConstraintTerm
        With_Renamed = 1
        NotWith_Renamed
        Before
        At_Renamed
        NotAfter
        NotBefore
        NotAt
        After
    End Enum

End Class
