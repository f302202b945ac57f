using LorviLin.Common.Helpers.HungarianAlgorithm;
using Xunit;

namespace LorviLin.Tests.Common
{
    public class HungarianSolverTests
    {
        [Fact]
        public void FindsTheCheapestAssignment()
        {
            Assert.Equal(new[] { 1, 0 }, HungarianSolver.FindMinimalMatching(new double[,] { { 4, 1 }, { 2, 3 } }));
            Assert.Equal(new[] { 1, 0, 2 }, HungarianSolver.FindMinimalMatching(new double[,] { { 4, 1, 3 }, { 2, 0, 5 }, { 3, 2, 2 } }));
        }

        [Fact]
        public void RefusesANonSquareMatrix()
        {
            Assert.Throws<System.ArgumentException>(() => HungarianSolver.FindMinimalMatching(new double[2, 3]));
        }
    }
}
