/*
 * Extension methods that copy one row or one column of a two-dimensional array into a new
 * one-dimensional array, or write such an array back over that row or column.
 */
namespace Galvator.Risk.SRA
{
    public static class MatrixExtensions
    {
        public static T[] GetRow<T>(this T[,] matrix, int row)
        {
            // Row length is the size of dimension 1, so for a 3x4 matrix GetRow returns 4
            // elements.
            int numCols = matrix.GetLength(1);
            T[] rowVector = new T[numCols];

            for (int i = 0; i < numCols; i++)
                rowVector[i] = matrix[row, i];
            return rowVector;
        }

        public static void SetRow<T>(this T[,] matrix, int row, T[] rowVector)
        {
            int numCols = matrix.GetLength(1);

            // Reads exactly numCols entries; a shorter rowVector throws IndexOutOfRangeException
            // after earlier cells are already overwritten, and extra entries are ignored.
            for (int i = 0; i < numCols; i++)
                matrix[row, i] = rowVector[i];
            return;
        }

        public static T[] GetCol<T>(this T[,] matrix, int col)
        {
            // Column length is the size of dimension 0, so a 3x4 matrix yields 3 elements.
            int numRows = matrix.GetLength(0);
            T[] colVector = new T[numRows];

            for (int i = 0; i < numRows; i++)
                colVector[i] = matrix[i, col];

            return colVector;
        }

        public static void SetCol<T>(this T[,] matrix, int col, T[] colVector)
        {
            int numRows = matrix.GetLength(0);

            for (int i = 0; i < numRows; i++)
                matrix[i, col] = colVector[i];
            return;
        }
    }
}
