using System;
using HdbZ.Contracts;
using SellaVia.Math;

namespace HdbZ.Project
{
    /// <summary>
    /// Makes HDB-Z positions. A saved position is rebuilt from its element name, insert point and
    /// direction angle in degrees.
    /// </summary>
    public static class ProductFactory
    {
        public static ISimpleHDBZPosition CreateHdbZPosition(Vector2D insertPoint, double angle, string elementName)
        {
            double rad = angle * Math.PI / 180.0;
            return new SimpleHDBZPosition
            {
                ElementName = elementName,
                InsertPoint = insertPoint,
                Direction = new UnitVector2D(Math.Cos(rad), Math.Sin(rad))
            };
        }

        private class SimpleHDBZPosition : ISimpleHDBZPosition
        {
            public string ElementName { get; set; }

            public Vector2D InsertPoint { get; set; }

            public UnitVector2D Direction { get; set; }

            public int RingNumber { get; set; }
        }
    }
}
