/*
 * xUnit tests for Calculator: each builds a DataTable of decimal criterion columns, optionally
 * with a score column, and sets one Ranks entry per criterion. It then calls CalculateAutoQ, saw
 * or topsis and checks the weights q, Kendall's W in w, or the values written to the score column.
 */
using System;
using System.Data;
using System.Linq;
using StatisticalCalculations;
using Xunit;

public class CalculatorTests
{
    /// <summary>
    /// Each array is one column F0, F1, and so on, and the row count comes from the first array.
    /// The score column is added after the criteria, so criterion c stays at index c. A null
    /// scoreType leaves the score column out.
    /// </summary>
    static DataTable Table(Type scoreType, params decimal[][] columns)
    {
        var dt = new DataTable();
        for (int c = 0; c < columns.Length; c++) dt.Columns.Add("F" + c, typeof(decimal));
        if (scoreType != null) dt.Columns.Add("score", scoreType);
        for (int r = 0; r < columns[0].Length; r++)
        {
            var row = dt.NewRow();
            for (int c = 0; c < columns.Length; c++) row[c] = columns[c][r];
            dt.Rows.Add(row);
        }
        return dt;
    }

    static Calculator WithRanks(params (bool isMin, decimal q)[] ranks)
    {
        var calc = new Calculator();
        // Ranks entries follow column order: entry i describes column Fi.
        foreach (var r in ranks) calc.Ranks.Add(new AutoQRankData { isMin = r.isMin, q = r.q });
        return calc;
    }

    [Fact]
    public void AutoQ_weights_follow_the_column_averages_and_W_is_Kendalls_formula()
    {
        // Normalised averages 0.8, 0.6 (lower is better: min/cell gives 1 and 0.2) and 0.6.
        var dt = Table(null, new[] { 3m, 5m }, new[] { 1m, 5m }, new[] { 1m, 5m });
        var calc = WithRanks((false, 0), (true, 0), (false, 0));
        calc.CalculateAutoQ(ref dt);

        Assert.Equal(new[] { 0.3m, 0.35m, 0.35m }, calc.Ranks.Select(r => r.q));
        // Column sums 1.6, 1.2, 1.2 around their mean 1.333: S = 0.071 + 0.018 + 0.018.
        Assert.Equal(Math.Round(12 * 0.107m / (2 * 2 * 3 * 8), 3), calc.w);
    }

    [Fact]
    public void AutoQ_W_stays_right_where_the_denominator_passes_int()
    {
        // m*m*n*(n*n-1) = 25,000,000*5*24 = 3,000,000,000, which is above int.MaxValue, so the
        // expected value casts m to decimal before multiplying.
        const int m = 5000, n = 5;
        decimal[] Col(Func<int, decimal> f) => Enumerable.Range(0, m).Select(f).ToArray();
        // Columns 0 and 4 are constant, while the other three alternate between two values.
        var dt = Table(null, Col(i => 5), Col(i => i % 2 == 0 ? 1 : 5), Col(i => i % 2 == 0 ? 1 : 10),
                       Col(i => i % 2 == 0 ? 1 : 2), Col(i => 7));
        var calc = WithRanks(Enumerable.Repeat((false, 0m), n).ToArray());
        calc.CalculateAutoQ(ref dt);

        decimal s = calc.Ranks.Sum(r => r.s);
        Assert.True(calc.w > 0);
        Assert.Equal(Math.Round(12 * s / ((decimal)m * m * n * (n * n - 1)), 3), calc.w);
    }

    [Fact]
    public void Saw_scores_are_the_weighted_sums_of_the_normalised_cells()
    {
        var dt = Table(typeof(decimal), new[] { 2m, 4m }, new[] { 2m, 4m });
        var calc = WithRanks((false, 0.6m), (true, 0.4m));
        calc.saw(ref dt, 1);

        // Row 0: 2/4 * 0.6 + 2/2 * 0.4; row 1: 4/4 * 0.6 + 2/4 * 0.4.
        Assert.Equal(new[] { 0.7m, 0.8m }, dt.Rows.Cast<DataRow>().Select(r => (decimal)r["score"]));
    }

    [Fact]
    public void Topsis_scores_closeness_to_the_ideal_and_fails_when_every_row_is_the_same()
    {
        // topsis writes double scores, so this score column is typed double.
        var dt = Table(typeof(double), new[] { 3m, 4m, 3.5m }, new[] { 4m, 3m, 3.5m });
        var calc = WithRanks((false, 0.5m), (true, 0.5m));
        Assert.True(calc.topsis(ref dt, 1));
        // Row 0 is the worst on both criteria, row 1 the best, row 2 halfway.
        var scores = dt.Rows.Cast<DataRow>().Select(r => (double)r["score"]).ToArray();
        Assert.Equal(0, scores[0], 9);
        Assert.Equal(1, scores[1], 9);
        Assert.Equal(0.5, scores[2], 9);

        // Both rows are identical, and topsis must return false for this table.
        var same = Table(typeof(double), new[] { 2m, 2m }, new[] { 3m, 3m });
        Assert.False(WithRanks((false, 0.5m), (true, 0.5m)).topsis(ref same, 1));
    }
}
