using SellaVia.Math;
using Xunit;

namespace HdbZ.Project.Tests
{
    public class ProductFactoryTests
    {
        [Fact]
        public void SavedPositionComesBackWithItsDirectionFromTheAngleInDegrees()
        {
            var position = ProductFactory.CreateHdbZPosition(new Vector2D(10, 20), 135, "HDB-Z 16/250/30/30");

            Assert.Equal("HDB-Z 16/250/30/30", position.ElementName);
            Assert.Equal(135, position.Direction.Angle, 9);
            Assert.Equal(1, position.Direction.Length, 12);
        }
    }
}
