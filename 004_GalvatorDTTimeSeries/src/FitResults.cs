/*
 * Keeps a list of fit results and picks the one whose statistic for a given criterion has the
 * lowest ranking value, or null when the list is empty.
 */
using System.Linq;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Galvator.DT.TimeSeries
{
    public class FitResults : Collection<FitResult>
    {
        public FitResults(IEnumerable<FitResult> results) : base(results.ToList()) { }

        public FitResult BestFit(Statistic.StatisticType criterion)
        {
            if (Count == 0)
                return null;

            double minValue = this.Min(r => r.GetStatistic(criterion).ValueForRanking);
            try
            {
                // Ties go to the earliest result; if any ranking value is NaN, Min returns NaN,
                // nothing equals it, First throws, and null is returned.
                return this.First(r => r.GetStatistic(criterion).ValueForRanking == minValue);
            }
            catch (System.InvalidOperationException)
            {
                return null;
            }
        }
    }
}
