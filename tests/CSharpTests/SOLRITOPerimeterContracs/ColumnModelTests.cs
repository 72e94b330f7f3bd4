/*
 * Checks that column bounds are centred on the origin and that a wallend swaps its two sides once
 * EdgeY is set.
 */
using System.Drawing;
using SOLRITO.Perimeter.Contracs;
using Xunit;

namespace SOLRITO.Perimeter.Contracs.Tests
{
    public class ColumnModelTests
    {
        [Fact]
        public void ColumnBoundsAreCentredAndTheWallTurnsWithEdgeY()
        {
            Assert.Equal(new RectangleF(-0.2f, -0.15f, 0.4f, 0.3f), new RectangleModel(0.4, 0.3).ColumnBounds);

            var wall = new WallendModel(1.0, 0.2);
            // The wall's 0.2 runs along x until EdgeY turns it.
            Assert.Equal(new RectangleF(-0.1f, -0.5f, 0.2f, 1.0f), wall.ColumnBounds);
            wall.EdgeY = new EdgeModel();
            Assert.Equal(new RectangleF(-0.5f, -0.1f, 1.0f, 0.2f), wall.ColumnBounds);
        }
    }
}
