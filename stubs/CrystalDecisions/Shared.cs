// Stand-in for Crystal Reports' CrystalDecisions.Shared, which can't be had here: the summary
// operations a report section totals its columns with.
namespace CrystalDecisions.Shared
{
    public enum SummaryOperation
    {
        Sum = 0,
        Average = 1,
        Maximum = 4,
        Minimum = 5,
        Count = 6
    }
}
