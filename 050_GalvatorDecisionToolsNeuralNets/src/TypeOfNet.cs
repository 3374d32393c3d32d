// no namespace for the sake of COM users
internal enum TypeOfNet : int
{
    /// <summary>
    /// The values must stay the same as the matching NetType members.
    /// </summary>
    NumericPredictorGrnn = 0,
    NumericPredictorMlfn = 1,
    CategoryPredictorPnn = 2,
    CategoryPredictorMlfn = 3
}
