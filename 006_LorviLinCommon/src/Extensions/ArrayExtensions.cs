/*
 * Pads a rectangular two-dimensional array into a square one whose side is its larger dimension,
 * filling the added cells with defaultVal; an already square array is returned as the same
 * instance, not a copy.
 */
namespace LorviLin.Common.Extensions
{
    using System;

    public static class ArrayExtensions
    {
        public static T[,] SquareArray<T>(this T[,] sourceArray, T defaultVal)
        {
            int width = sourceArray.GetLength(0);
            int height = sourceArray.GetLength(1);
            var maxVal = Math.Max(width, height);
            T[,] squareArray = new T[maxVal, maxVal];

            if (width == height)
            {
                return sourceArray;
            }

            for (int x = 0; x < maxVal; x++)
            {
                for (int y = 0; y < maxVal; y++)
                {
                    // Example: a 2x3 source gives a 3x3 result whose row x = 2 holds only
                    // defaultVal.
                    if (x >= width ||  y >= height)
                    {
                        squareArray[x, y] = defaultVal;
                    }
                    else
                    {
                        squareArray[x, y] = sourceArray[x, y];
                    }
                }
            }

            return squareArray;
        }
    }
}
