using System;
using Xunit;

namespace SOLRITO.Calculation.Kernel.SOLMENIA.Tests
{
    public class UniformlyAnchorCountsStrategyTests
    {
        [Fact]
        public void NoRowGetsMoreAnchorsThanTheMaximum()
        {
            var strategy = (IAnchorCountsStrategy)Activator.CreateInstance(typeof(IAnchorCountsStrategy).Assembly
                .GetType("SOLRITO.Calculation.Kernel.SOLMENIA.Strategies.UniformlyAnchorCountsStrategy"));

            // 27 anchors in rows of 5 to 6: four rows of 6 leave 3, too few for a row of its own.
            Assert.Equal(new[] { 6, 6, 5, 5, 5 }, strategy.GetAnchorCounts(27, 5, 6));
        }
    }
}
