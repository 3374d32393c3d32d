''' <summary>
''' A time, iteration-count record used to cache a data point for the simulation or optimization progress.
''' </summary>
Public Structure TimingRecord

    ''' <summary>
    ''' Being a structure with read-only properties, a record is copied by value and cannot
    ''' change once constructed.
    ''' </summary>
    Public Sub New(p_TotalIterationsPerformed As Integer,
                   p_ElapsedRuntime As TimeSpan)
        ' Neither argument is checked, so negative counts or time spans are stored as given.
        Me.TotalIterationsPerformed = p_TotalIterationsPerformed
        Me.ElapsedRuntime = p_ElapsedRuntime
    End Sub

    ''' <summary>
    ''' Return the total iterations performed for this record.  For an optimization, this is just the number of opt
    ''' iterations.  For a simulation, it's the total of opt iterations and sim iterations.  In either case, this
    ''' is a simple cumulative count of iterations of the task currently running.
    ''' </summary>
    Public ReadOnly Property TotalIterationsPerformed() As Integer

    ''' <summary>
    ''' The amount of time spent running an optimization or simulation, measured at the beginning and end of this
    ''' record.  The sum of each interval is the total time spent performing iterations.
    ''' </summary>
    Public ReadOnly Property ElapsedRuntime() As TimeSpan

End Structure ' Timing Record
