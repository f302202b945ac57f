// Stand-in for DotNetMatrix, the matrix library the engine (002) grades layout solutions with
// (ParetoFilter, SolutionsSorter). No registry serves it. GeneralMatrix here does the real work
// its callers use: element access, sub-matrices, transpose and product.
using System;

namespace DotNetMatrix
{
    /// <summary>A dense matrix of doubles, kept as an array of rows.</summary>
    public class GeneralMatrix
    {
        private readonly double[][] _rows;
        private readonly int _columns;

        /// <summary>Wraps the given rows (not copied); every row must have the same length.</summary>
        public GeneralMatrix(double[][] rows)
        {
            _rows = rows ?? throw new ArgumentNullException(nameof(rows));
            _columns = rows.Length == 0 ? 0 : rows[0].Length;
            foreach (var row in rows)
                if (row.Length != _columns) throw new ArgumentException("All rows must have the same length.", nameof(rows));
        }

        private GeneralMatrix(int rowCount, int columnCount)
        {
            _rows = new double[rowCount][];
            for (var i = 0; i < rowCount; i++) _rows[i] = new double[columnCount];
            _columns = columnCount;
        }

        public int RowDimension => _rows.Length;

        public int ColumnDimension => _columns;

        /// <summary>The rows themselves: changing them changes the matrix.</summary>
        public double[][] Array() => _rows;

        public double GetElement(int row, int column) => _rows[row][column];

        public void SetElement(int row, int column, double value) => _rows[row][column] = value;

        /// <summary>Rows firstRow..lastRow (inclusive) of the given columns.</summary>
        public GeneralMatrix GetMatrix(int firstRow, int lastRow, int[] columns)
        {
            var result = new GeneralMatrix(lastRow - firstRow + 1, columns.Length);
            for (var i = firstRow; i <= lastRow; i++)
                for (var j = 0; j < columns.Length; j++)
                    result._rows[i - firstRow][j] = _rows[i][columns[j]];
            return result;
        }

        public GeneralMatrix Transpose()
        {
            var result = new GeneralMatrix(_columns, RowDimension);
            for (var i = 0; i < RowDimension; i++)
                for (var j = 0; j < _columns; j++)
                    result._rows[j][i] = _rows[i][j];
            return result;
        }

        public GeneralMatrix Multiply(GeneralMatrix other)
        {
            if (other.RowDimension != _columns)
                throw new ArgumentException("Matrix inner dimensions must agree.", nameof(other));
            var result = new GeneralMatrix(RowDimension, other._columns);
            for (var i = 0; i < RowDimension; i++)
                for (var j = 0; j < other._columns; j++)
                {
                    double sum = 0;
                    for (var k = 0; k < _columns; k++)
                        sum += _rows[i][k] * other._rows[k][j];
                    result._rows[i][j] = sum;
                }
            return result;
        }
    }
}
