namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Lets a user interface follow long fits: the fitting code calls these methods and a window
    /// handles the events (to show progress and pump its messages).
    /// </summary>
    public static class UIRefresher
    {
        public delegate void RefreshUIRequestHandler(string status, double progress);
        public delegate void FitModelHandler(string model, string seriesName);

        public static event RefreshUIRequestHandler RefreshUIRequest;
        public static event FitModelHandler FitModelBegin;
        public static event FitModelHandler FitModelEnd;

        public static void RefreshUI(string status = null, double progress = double.NaN)
        {
            RefreshUIRequest?.Invoke(status, progress);
        }

        internal static void BeginFit(string model, string seriesName)
        {
            FitModelBegin?.Invoke(model, seriesName);
        }

        internal static void EndFit(string model, string seriesName)
        {
            FitModelEnd?.Invoke(model, seriesName);
        }
    }

    /// <summary>Thrown when too few data are given to synchronize a time series.</summary>
    public class ErrorSyncDataTooShort : System.Exception
    {
        public ErrorSyncDataTooShort() : base("Synchronization data too short.") { }
        public ErrorSyncDataTooShort(string message) : base(message) { }
    }
}
