''' <summary>
''' Members have no explicit values, so they number from 0 in declaration order and
''' FitComparison is the default. Inserting or reordering members changes the integers behind
''' existing views.
''' </summary>
Public Enum FitResultWindowView
    ''' <summary>
    ''' Represents the Fit Comparison view of the Fit Results window
    ''' </summary>
    FitComparison

    ''' <summary>
    ''' Represents the P-P graph view of the Fit Results window
    ''' </summary>
    PPGraph

    ''' <summary>
    ''' Represents the Q-Q graph view of the Fit Results window
    ''' </summary>
    QQGraph

    ''' <summary>
    ''' Represents the Bootstrap Confidence Intervals Tornado Graph view of the Fit Results Window
    ''' </summary>
    BootstrapConfidenceIntervals

    ''' <summary>
    ''' Represents the Bootstrap Goodness Of Fit Statistic Histogram view of the Fit Results Window
    ''' </summary>
    BootstrapGoodnessOfFit

    ''' <summary>
    ''' Represents the Summary Table view of the Fit Results Window
    ''' </summary>
    SummaryTable
End Enum
