/*
 * Finds a minimum-cost assignment of rows to columns in a square cost matrix using the Hungarian
 * method. `FindMinimalMatching` works on a clone of the input. It first reduces every row and
 * column so each holds a zero, then greedily stars independent zeros. It then runs a three-step
 * state machine over the shared star/prime states and row/column cover flags: step 1 covers
 * starred columns and stops once there are n of them; step 2 primes uncovered zeros and, when
 * possible, builds an alternating path that adds one star; step 3 shifts values to create new
 * zeros. The stars then give each row its column.
 */
using System;
using System.Collections.Generic;
using System.Linq;

// https://en.wikipedia.org/wiki/Hungarian_algorithm
namespace LorviLin.Common.Helpers.HungarianAlgorithm
{
    public static class HungarianSolver
    {
        /// <summary>
        /// Marks a zero's row and column; (−1,−1) is the value `FindZero` returns when it finds no
        /// uncovered zero.
        /// </summary>
        struct ZeroLocation
        {
            public ZeroLocation(int row, int column)
            {
                Row = row;
                Column = column;
            }

            public int Row { get; }

            public int Column { get; }
        }

        /// <summary>
        /// Starred zeros form the current set of independent zeros, at most one per row and column;
        /// primed zeros are candidates found during step 2, and all primes are cleared after each
        /// augmentation.
        /// </summary>
        enum MatrixMemberStates
        {
            NonStarred = 0,
            Starred = 1,
            Primed = 2
        }

        /// <summary>
        /// Returns `result[row]` = assigned column. For [[4,1],[2,3]], row reduction gives
        /// [[3,0],[0,1]], the column minima are 0, and zeros (0,1) and (1,0) are starred at once,
        /// so step 1 finishes with [1,0] at a total cost of 1 + 2 = 3.
        /// </summary>
        public static int[] FindMinimalMatching(double[,] inputMatrix)
        {
            // Cloning keeps the caller's matrix unchanged, so it can still be passed to
            // `GetCumulatedMatchingScore` with its original costs.
            var clonedInputMatrix = (double[,])inputMatrix.Clone();

            int rowLength = clonedInputMatrix.GetLength(0);
            int columnLength = clonedInputMatrix.GetLength(1);

            if (rowLength != columnLength)
            {
                throw new ArgumentException("Input Matrix must be Square");
            }

            // Subtracting each minimum from itself gives an exact 0.0, which is what the
            // exact-equality zero tests below rely on. The order, rows then columns, leaves a zero
            // in every row and every column.
            SubstractMinElementInRows(clonedInputMatrix);
            SubstractMinElementInColumns(clonedInputMatrix);

            MatrixMemberStates[,] matrixMemberStates = new MatrixMemberStates[rowLength, columnLength];
            // New enum arrays already hold 0 (`NonStarred`), so this explicit pass only restates
            // that starting state.
            InitMatrixMemberStates(matrixMemberStates);

            StarZeros(matrixMemberStates, clonedInputMatrix);

            // state machine
            bool[] rowsCovered = new bool[rowLength];
            bool[] colsCovered = new bool[columnLength];

            // Each step returns the next step number, and −1 ends the loop: step 1 leads to 2 or
            // ends, step 2 leads to 1 or 3, and step 3 always leads back to 2.
            int stepNumber = 1;
            do
            {
                switch (stepNumber)
                {
                    case 1:
                        stepNumber = CheckIfMinimalMatchingAchieved(matrixMemberStates, colsCovered, columnLength, rowLength);
                        break;
                    case 2:
                        stepNumber = CheckIfAllIndependZerosAreSelected(clonedInputMatrix, matrixMemberStates, rowsCovered, colsCovered, columnLength, rowLength);
                        break;
                    case 3:
                        stepNumber = CreateNewZeros(clonedInputMatrix, rowsCovered, colsCovered, columnLength, rowLength);
                        break;
                }
            } while (stepNumber != -1);

            return GetMinimalMatching(rowLength, columnLength, matrixMemberStates);
        }

        /// <summary>
        /// Sums the original costs at the matched cells; `rowColumnMatchs` must have an entry for
        /// every row.
        /// </summary>
        public static double GetCumulatedMatchingScore(double[,] inputMatrix, int[] rowColumnMatchs)
        {
            var elementsSums = GetMatchingScoresBetweenElementsPairs(inputMatrix, rowColumnMatchs);
            return elementsSums.Aggregate(0.0, (acc, cost) => acc + cost);
        }

        /// <summary>
        /// Scans row by row and stars the first zero whose row and column have no star yet. The
        /// cover arrays here are local and separate from the state machine's covers.
        /// </summary>
        private static void StarZeros(MatrixMemberStates[,] matrixMemberStates, double[,] matrix)
        {
            int rowLength = matrix.GetLength(0);
            int columnLength = matrix.GetLength(1);

            bool[] rowsCovered = new bool[rowLength];
            bool[] colsCovered = new bool[columnLength];

            for (int i = 0; i < rowLength; i++)
            {
                for (int j = 0; j < columnLength; j++)
                {
                    if (matrix[i, j] == 0 && !rowsCovered[i] && !colsCovered[j])
                    {
                        matrixMemberStates[i, j] = MatrixMemberStates.Starred;
                        rowsCovered[i] = true;
                        colsCovered[j] = true;
                    }
                }
            }
        }

        private static void SubstractMinElementInRows(double[,] matrix)
        {
            int rowLength = matrix.GetLength(0);
            int columnLength = matrix.GetLength(1);

            for (int row = 0; row < rowLength; row++)
            {
                double currentRowMin = double.MaxValue;
                for (int col = 0; col < columnLength; col++)
                {
                    currentRowMin = Math.Min(currentRowMin, matrix[row, col]);
                }

                for (int col = 0; col < columnLength; col++)
                {
                    matrix[row, col] -= currentRowMin;
                }
            }
        }

        private static void SubstractMinElementInColumns(double[,] matrix)
        {
            int rowLength = matrix.GetLength(0);
            int columnLength = matrix.GetLength(1);

            for (int col = 0; col < columnLength; col++)
            {
                double currentColMin = double.MaxValue;
                for (int row = 0; row < rowLength; row++)
                {
                    currentColMin = Math.Min(currentColMin, matrix[row, col]);
                }

                for (int row = 0; row < rowLength; row++)
                {
                    matrix[row, col] -= currentColMin;
                }
            }
        }

        /// <summary>
        /// Only ever sets flags. The arrays start all false, and `FindNewIndependentZeros` clears
        /// them before returning here, so the count equals the number of stars. Stars never share a
        /// column, so n covered columns means n stars in n distinct rows, which is a complete
        /// assignment.
        /// </summary>
        private static int CheckIfMinimalMatchingAchieved(
            MatrixMemberStates[,] matrixMemberStates,
            bool[] colsCovered,
            int columnLength,
            int rowLength)
        {
            for (int row = 0; row < rowLength; row++)
            {
                for (int col = 0; col < columnLength; col++)
                {
                    if (matrixMemberStates[row, col] == MatrixMemberStates.Starred)
                    {
                        colsCovered[col] = true;
                    }
                }
            }

            int numberOfCoveredCols = 0;
            for (int col = 0; col < columnLength; col++)
            {
                if (colsCovered[col])
                {
                    numberOfCoveredCols++;
                }
            }

            if (numberOfCoveredCols == rowLength)
            {
                return -1;
            }

            return 2;
        }
        /// <summary>
        /// The step 2 is an algorithm to find independent zeros - ZeroLocation are independent if they don't share a common row or col. Let's SelectedZeros the set of found independent zeros.
        /// Independent zeros of the matrix <= rows(columns) of the cost matrix. (1)
        /// In the case of an equality, then it means that we have found a perfect matching of the squared cost matrix. Finally it is a minimal matching of the inputMatrix.
        /// Otherwise go to the next step.
        /// </summary>
        /// <returns>1 once a new series of independent zeros has been built -- 3 if there is no uncovered zero left</returns>
        private static int CheckIfAllIndependZerosAreSelected(
            double[,] matrix,
            MatrixMemberStates[,] matrixMemberStates,
            bool[] rowsCovered,
            bool[] colsCovered,
            int columnLength,
            int rowLength)
        {
            // Step 1 - If an uncovered (row and columns) 0 is present then it is "primed"
            // Step 2 - if the uncovered prime zero contains a "starred" zero in it's row then goes to the associated col (the starred zero will become primed)
            // Step 3 - if there is no "starred" zero in it's row and no starred zero in it's col goes to step 4.
            // Step 4 -- Finally -- Construct a series of alternating "primed" and "starred" zeros.
            while (true)
            {
                // Scans uncovered cells in row-major order and takes the first zero found.
                var noCoveredZeroLocation = FindZero(matrix, rowsCovered, colsCovered, columnLength, rowLength);

                if (noCoveredZeroLocation.Row == -1)
                {
                    return 3;
                }

                matrixMemberStates[noCoveredZeroLocation.Row, noCoveredZeroLocation.Column] = MatrixMemberStates.Primed;
                // A star in the same row is covered by that row instead: the row becomes covered
                // and the star's column is uncovered, which can expose further zeros in that
                // column.
                int starCol = FindStarInRow(matrixMemberStates, columnLength, noCoveredZeroLocation.Row);
                if (starCol == -1)
                {
                    // No star found in the primed row, let's construct a series of alternating "primed" and "starred" zeros
                    return FindNewIndependentZeros(matrixMemberStates, rowsCovered, colsCovered, columnLength, rowLength, noCoveredZeroLocation);
                }

                rowsCovered[noCoveredZeroLocation.Row] = true;
                colsCovered[starCol] = false;
            }
        }

        /// <summary>
        /// Starts from a primed zero whose row has no star. The path alternates: a star in the
        /// prime's column, then the prime in that star's row, and so on until a column has no star.
        /// Flipping the path gives one more star than before, still one per row and column.
        /// </summary>
        private static int FindNewIndependentZeros(
            MatrixMemberStates[,] matrixMemberStates,
            bool[] rowsCovered,
            bool[] colsCovered,
            int columnLength,
            int rowLength,
            ZeroLocation pathStart)
        {
            // Construct a series of alternating "primed" and "starred" zeros
            var path = new List<ZeroLocation> { pathStart };
            var lastPrimedElement = pathStart;

            while (true)
            {
                // `FindStarInColumn` returns a row index, which is used as the row of the starred
                // zero.
                int starCol = FindStarInColumn(matrixMemberStates, rowLength, lastPrimedElement.Column);
                if (starCol == -1) break;

                var starredElement = new ZeroLocation(starCol, lastPrimedElement.Column);
                path.Add(starredElement);

                // A prime always exists here. This star's column was uncovered when a prime was
                // found in it, and a starred column is uncovered only by the line in step 2 that
                // also covers the star's row after priming a zero in it.
                int primedCol = FindPrimeInRow(matrixMemberStates, columnLength, starredElement.Row);
                lastPrimedElement = new ZeroLocation(starredElement.Row, primedCol);
                path.Add(lastPrimedElement);
            }

            // Clearing covers and primes gives step 1 a fresh start, where it covers the columns
            // of the enlarged star set.
            StarPrimedElementAndUnstarStarredElement(matrixMemberStates, path);
            ClearCovers(rowsCovered, colsCovered, columnLength, rowLength);
            ClearPrimes(matrixMemberStates, columnLength, rowLength);

            return 1;
        }

        /// <summary>
        /// Subtracts the smallest uncovered value m from each uncovered cell and adds it to each
        /// cell covered twice; cells covered once stay the same. With m = 2, an uncovered 2 becomes
        /// a new zero, while existing stars and primes, which lie in cells covered once, keep their
        /// zeros.
        /// </summary>
        private static int CreateNewZeros(
            double[,] matrix,
            bool[] rowsCovered,
            bool[] colsCovered,
            int columnLength,
            int rowLength)
        {
            double minElementAmongNotCoveredItems = FindMinimumAmongNotCoveredItems(matrix, rowsCovered, colsCovered, columnLength, rowLength);
            for (int r = 0; r < rowLength; r++)
            {
                for (int c = 0; c < columnLength; c++)
                {
                    if (rowsCovered[r] && colsCovered[c])
                    {
                        matrix[r, c] += minElementAmongNotCoveredItems;
                    }
                    if (!colsCovered[c] && !rowsCovered[r])
                    {
                        matrix[r, c] -= minElementAmongNotCoveredItems;
                    }
                }
            }

            return 2;
        }

        private static double FindMinimumAmongNotCoveredItems(
            double[,] matrix,
            bool[] rowsCovered,
            bool[] colsCovered,
            int columnLength,
            int rowLength)
        {
            // Starts at `MaxValue`, so the first uncovered cell always replaces it.
            double minFreeItem = double.MaxValue;

            for (int row = 0; row < rowLength; row++)
            {
                for (int col = 0; col < columnLength; col++)
                {
                    if (!rowsCovered[row] && !colsCovered[col])
                    {
                        minFreeItem = Math.Min(minFreeItem, matrix[row, col]);
                    }
                }
            }

            return minFreeItem;
        }

        private static int FindStarInRow(MatrixMemberStates[,] matrixMemberStates, int columnLength, int row)
        {
            for (int col = 0; col < columnLength; col++)
            {
                if (matrixMemberStates[row, col] == MatrixMemberStates.Starred)
                {
                    return col;
                }
            }
            return -1;
        }

        private static int FindStarInColumn(MatrixMemberStates[,] matrixMemberStates, int rowLength, int col)
        {
            for (int row = 0; row < rowLength; row++)
            {
                if (matrixMemberStates[row, col] == MatrixMemberStates.Starred)
                {
                    return row;
                }
            }

            return -1;
        }

        private static int FindPrimeInRow(MatrixMemberStates[,] matrixMemberStates, int columnLength, int row)
        {
            for (int col = 0; col < columnLength; col++)
            {
                if (matrixMemberStates[row, col] == MatrixMemberStates.Primed)
                {
                    return col;
                }
            }

            // Reaching this would break the invariant stated in `FindNewIndependentZeros`, so it
            // is reported by an exception rather than a sentinel value.
            throw new NotSupportedException("HungarianSolver : There should always be primed zero on the corresponding row)");
        }

        private static ZeroLocation FindZero(
            double[,] matrix,
            bool[] rowsCovered,
            bool[] colsCovered,
            int columnLength,
            int rowLength)
        {
            for (int row = 0; row < rowLength; row++)
            {
                for (int col = 0; col < columnLength; col++)
                {
                    if (matrix[row, col] == 0 && !rowsCovered[row] && !colsCovered[col])
                    {
                        return new ZeroLocation(row, col);
                    }
                }
            }

            // −1 in `Row` tells step 2 to move on to step 3.
            return new ZeroLocation(-1, -1);
        }

        /// <summary>
        /// Only cells on the path change: starred cells lose their star and primed cells become
        /// stars; other primes are left for `ClearPrimes`.
        /// </summary>
        private static void StarPrimedElementAndUnstarStarredElement(MatrixMemberStates[,] matrixMemberStates, List<ZeroLocation> path)
        {
            path.ForEach(pathItem =>
            {
                switch (matrixMemberStates[pathItem.Row, pathItem.Column])
                {
                    case MatrixMemberStates.Starred:
                        matrixMemberStates[pathItem.Row, pathItem.Column] = MatrixMemberStates.NonStarred;
                        break;
                    case MatrixMemberStates.Primed:
                        matrixMemberStates[pathItem.Row, pathItem.Column] = MatrixMemberStates.Starred;
                        break;
                }
            });
        }

        private static void ClearPrimes(MatrixMemberStates[,] matrixMemberStates, int columnLength, int rowLength)
        {
            for (int row = 0; row < rowLength; row++)
            {
                for (int col = 0; col < columnLength; col++)
                {
                    if (matrixMemberStates[row, col] == MatrixMemberStates.Primed)
                    {
                        matrixMemberStates[row, col] = MatrixMemberStates.NonStarred;
                    }
                }
            }
        }

        private static void ClearCovers(bool[] rowsCovered, bool[] colsCovered, int columnLength, int rowLength)
        {
            for (int row = 0; row < rowLength; row++)
            {
                rowsCovered[row] = false;
            }

            for (int col = 0; col < columnLength; col++)
            {
                colsCovered[col] = false;
            }
        }

        /// <summary>
        /// Reads each row's starred column. At termination there are n stars in distinct rows and
        /// columns, so every row gets exactly one entry.
        /// </summary>
        private static int[] GetMinimalMatching(int rowLength, int columnLength, MatrixMemberStates[,] matrixMemberStates)
        {
            int[] result = new int[rowLength];
            for (int row = 0; row < rowLength; row++)
            {
                for (int col = 0; col < columnLength; col++)
                {
                    if (matrixMemberStates[row, col] == MatrixMemberStates.Starred)
                    {
                        result[row] = col;
                        break;
                    }
                }
            }
            return result;
        }

        private static IEnumerable<double> GetMatchingScoresBetweenElementsPairs(double[,] inputMatrix, int[] rowColumnMatchs)
        {
            for (var row = 0; row < inputMatrix.GetLength(0); row++)
            {
                // Enumerated lazily: the costs are read from `inputMatrix` only as `Aggregate`
                // consumes them.
                yield return inputMatrix[row, rowColumnMatchs[row]];
            }
        }

        private static void InitMatrixMemberStates(MatrixMemberStates[,] matrix)
        {
            var rowLength = matrix.GetLength(0);
            var columnLength = matrix.GetLength(1);
            for (int row = 0; row < rowLength; row++)
            {
                for (int col = 0; col < columnLength; col++)
                {
                    matrix[row, col] = MatrixMemberStates.NonStarred;
                }
            }
        }
    }
}
