/*
 * Per-column record that Calculator reads for min/max direction and fills with column totals,
 * averages, weights q and squared deviations.
 */
namespace StatisticalCalculations
{
    public class AutoQRankData
    {
        public bool isMin { get; set; }

        public decimal tSum { get; set; }
        public decimal tAvg { get; set; }
        public decimal gi { get; set; }
        public decimal one1Minus_gi { get; set; }
        public decimal q { get; set; }
        public decimal s { get; set; }

        public AutoQRankData()
        {
        }
    }
}
