/*
 * Scores table rows against criteria, one criterion per column, with the shared Ranks list giving
 * each column's min or max direction and receiving its weight q. CalculateAutoQ runs first: it
 * normalizes its table in place, derives q from the column averages and stores coefficient w. saw
 * and topsis then normalize a table's criterion columns in place and write each row's q-weighted
 * score into its last column.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Diagnostics;

namespace StatisticalCalculations
{
    public class Calculator
    {
        /// <summary>
        /// Filled by the caller with one entry per criterion column, in column order; every method
        /// indexes it by column position.
        /// </summary>
        public readonly List<AutoQRankData> Ranks = new List<AutoQRankData>();

        /// <summary>
        /// Keeps its previous value when CalculateAutoQ skips the weighting step.
        /// </summary>
        public decimal w { get; set; }

        public Calculator()
        {
        }

        /// <summary>
        /// Treats every column as a criterion, so each must hold decimals and Ranks needs an entry
        /// for each.
        /// </summary>
        public void CalculateAutoQ(ref DataTable dtInputData)
        {
            DataColumn col = null;
            bool bIsMin = false;
            decimal dBestCell = 0;

            //Normalize the data
            int col_i = 0;
            for (col_i = 0; col_i <= dtInputData.Columns.Count - 1; col_i++)
            {
                col = dtInputData.Columns[col_i];
                bIsMin = Ranks[col_i].isMin;
                dBestCell = (decimal)dtInputData.Compute(string.Format("{0}([{1}])", bIsMin ? "min" : "max", col.ColumnName), null);

                Debug.WriteLine(col);
                foreach (DataRow r in dtInputData.Rows)
                {
                    // The best cell maps to 1: a min column 2, 4 becomes 1, 0.5; a max column 5,
                    // 10 becomes 0.5, 1.
                    if (bIsMin)
                    {
                        r[col] = DefaultRound(dBestCell / (decimal)r[col]); //lowest = lowest/origincell
                    }
                    else
                    {
                        r[col] = DefaultRound((decimal)r[col] / dBestCell); //highest: origincell / highest
                    }

                    Debug.WriteLine(r[col]);
                }

                // Taken after the rewrite, so they describe normalized values; only the average is
                // rounded.
                Ranks[col_i].tSum = (decimal)dtInputData.Compute(string.Format("sum([{0}])", col.ColumnName), null);
                Ranks[col_i].tAvg = DefaultRound((decimal)dtInputData.Compute(string.Format("avg([{0}])", col.ColumnName), null));
            }

            //calculate the mean of all column sums
            decimal allSum = Ranks.Sum(x => x.tSum);
            // Sum, not mean, of the column averages; gi divides by it.
            decimal totalAverage = Ranks.Sum(x => x.tAvg);
            int classified_cell_count = Ranks.Count;

            decimal allThesis_Q_Mean = DefaultRound(allSum / classified_cell_count);

            int original_cell_count = dtInputData.Rows.Count;

            //Critic, AutoQ Declarations
            //for each thesis q, get its tAvg / the total (can only run after getting total average)
            //get total(1 - gi)
            //for each thesis, new column = 1-gi/sum(1-gi)
            //get total S (can only run after get Q)
            foreach (AutoQRankData AQR in Ranks)
            {
                // Averages 0.75 and 0.75 give gi 0.5 and one1Minus_gi 0.5 each, totalling 1.
                AQR.gi = DefaultRound(AQR.tAvg / totalAverage);
                AQR.one1Minus_gi = 1 - AQR.gi;
            }

            decimal total_1_minus_gi = Ranks.Sum(x=>x.one1Minus_gi);

            // A single rank gives gi 1 and a zero total, so q, s and w keep their previous values;
            // the check also guards the q division.
            if(total_1_minus_gi > 0)
            {
                foreach (AutoQRankData AQR in Ranks)
                {
                    AQR.q = DefaultRound(AQR.one1Minus_gi / total_1_minus_gi);
                    // Squared gap between column sum and mean sum: sums 1.5 and 2 around 1.75 each
                    // give 0.0625, rounded to 0.062.
                    AQR.s = DefaultRound((AQR.tSum - allThesis_Q_Mean) * (AQR.tSum - allThesis_Q_Mean));
                }
                decimal total_s = Ranks.Sum(x => x.s);
                // Coefficient of the form 12*S / (m^2 * n * (n^2 - 1)), with m rows and n
                // criteria.
                w = 12 * total_s / ((decimal)original_cell_count * original_cell_count * classified_cell_count * ((classified_cell_count * classified_cell_count) - 1));
                // With 2 rows and 2 criteria the denominator is 2*2*2*3 = 24, so w = S/2.
                w = DefaultRound(w);
            }
        }

        /// <summary>
        /// Needs q from CalculateAutoQ, else every score is 0. Normalizes like CalculateAutoQ but
        /// unrounded, and overwrites the last column with the score.
        /// </summary>
        public void saw(ref DataTable dtCount, int iLastDataColumnIndex)
        {
            int row_i, col_i;
            DataRow dr;
            decimal minval = 0;
            decimal maxval = 0;

            for (col_i = 0; col_i <= iLastDataColumnIndex; col_i++)
            {
                // Only the bound this column uses is refreshed; the other may be stale but isn't
                // read.
                if (Ranks[col_i].isMin)
                    minval = minCelltb0(ref dtCount, col_i, dtCount.Rows.Count - 1);
                else
                    maxval = maxCelltb0(ref dtCount, col_i, dtCount.Rows.Count - 1);

                for (row_i = 0; row_i <= dtCount.Rows.Count - 1; row_i++)
                {
                    dr = dtCount.Rows[row_i];
                    if (Ranks[col_i].isMin)
                        dr[col_i] = minval / (decimal)dr[col_i];
                    else
                        dr[col_i] = (decimal)dr[col_i] / maxval;
                }
            }

            for (row_i = 0; row_i <= dtCount.Rows.Count - 1; row_i++)
            {
                dr = dtCount.Rows[row_i];
                decimal s = 0;
                for (col_i = 0; col_i <= iLastDataColumnIndex; col_i++)
                {
                    // Normalized cells 1 and 0.5 with q 0.5 each score 0.75.
                    s = s + (decimal)dr[col_i] * Ranks[col_i].q;
                }
                dr[dtCount.Columns.Count - 1] = s;
            }
        }

        /// <summary>
        /// Returns false, stopping, at the first row whose two distances are both zero, or when
        /// there are no rows; that row and later rows keep their old last-column value.
        /// </summary>
        public bool topsis(ref DataTable dtCount, int iLastDataColumnIndex)
        {
            DataRow dr = null;
            double sum = 0;
            double s_p = 0;

            for (int col_i = 0; col_i <= iLastDataColumnIndex; col_i++)
            {
                sum = 0;
                for (int row_i = 0; row_i <= dtCount.Rows.Count - 1; row_i++)
                {
                    dr = dtCount.Rows[row_i];
                    sum = sum + Math.Pow((double)(decimal)dr[col_i], 2) ;
                }
               
                // Cells 3 and 4 give norm 5 and become 0.6 and 0.8 before weighting.
                sum = Math.Sqrt(sum);

                //now r becomes normalized cell
                //Normalized decision matrix
                //then add thesis q
                //start:weighted normalized decision matrix

                for (int row_i = 0; row_i <= dtCount.Rows.Count - 1; row_i++)
                {
                    dr = dtCount.Rows[row_i];
                    // An all-zero column gives norm 0 and a NaN quotient, which the decimal
                    // conversion rejects with an exception.
                    dr[col_i] = (decimal)((double)(decimal)dr[col_i] / sum) * Ranks[col_i].q;
                }
            }

            //distance.  p = positive
            for (int row_i = 0; row_i <= dtCount.Rows.Count - 1; row_i++)
            {
                dr = dtCount.Rows[row_i];
                sum = 0;
                s_p = 0;
                
                for (int col_i = 0; col_i <= iLastDataColumnIndex; col_i++)
                {
                    // sum is the distance to the ideal (min for isMin columns, else max) and s_p
                    // the distance to the opposite extreme, both taken from the weighted table.
                    if (Ranks[col_i].isMin)
                    {
                        sum = sum + Math.Pow((double)((decimal)dr[col_i] - minCelltb0(ref dtCount, col_i, dtCount.Rows.Count - 1)), 2);
                        s_p = s_p + Math.Pow((double)(decimal)dr[col_i] - (double)maxCelltb0(ref dtCount, col_i, dtCount.Rows.Count - 1), 2);
                    }
                    else
                    {
                        sum = sum + Math.Pow((double)(decimal)dr[col_i] - (double)maxCelltb0(ref dtCount, col_i, dtCount.Rows.Count - 1), 2);
                        s_p = s_p + Math.Pow((double)(decimal)dr[col_i] - (double)minCelltb0(ref dtCount, col_i, dtCount.Rows.Count - 1), 2);
                    }
                }
                sum = Math.Sqrt(sum);
                s_p = Math.Sqrt(s_p);

                // Distances 0.1 to the ideal and 0.3 to the opposite give 0.3 / 0.4 = 0.75; nearer
                // 1 is better.
                if((sum + s_p) > 0)
                   dr[dtCount.Columns.Count - 1] = (s_p / (sum + s_p));
                else
                {
                    break;
                }
            }
            return (sum + s_p) > 0;
        }

        // Rounds to 3 decimal places.
        private static decimal DefaultRound(decimal number)
        {
            // Decimal midpoints round to even: 0.0625 gives 0.062.
            return Math.Round(number, 3);
        }

        // The method is to return the max value in the specificed column of the specificed table. THE SAME PRECISION as the original value.
        public decimal maxCelltb0(ref DataTable dt, int col, int endrow)
        {
            decimal maxVal, maxVal2;
            DataRow r;
            int row_i;

            // Row 0 must exist and endrow is inclusive; callers pass Rows.Count - 1 for the whole
            // column.
            r = dt.Rows[0];
            maxVal = (decimal)r[col];
            for (row_i = 1; row_i <= endrow; row_i++)
            {
                r = dt.Rows[row_i];
                maxVal2 = (decimal)r[col];
                if (maxVal2 > maxVal)
                {
                    maxVal = maxVal2;
                }
            }
            return maxVal;
        }

        // The method is to return the min value in the specificed column of the specificed table. THE SAME PRECISION as the original value.
        public decimal minCelltb0(ref DataTable dt, int col, int endrow)
        {
            decimal minVal, minVal2;
            DataRow r;
            int row_i;

            // Cells are unboxed as decimal, so a DBNull or other type throws.
            r = dt.Rows[0];
            minVal = (decimal)r[col];
            for (row_i = 1; row_i <= endrow; row_i++)
            {
                r = dt.Rows[row_i];
                minVal2 = (decimal)r[col];
                if (minVal2 < minVal)
                {
                    minVal = minVal2;
                }
            }
            return minVal;
        }
    }
}
