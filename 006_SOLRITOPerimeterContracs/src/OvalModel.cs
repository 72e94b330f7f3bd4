/*
 * Oval column model: passes x and y unchanged to the rectangle base, overriding only ColumnType.
 */
using System;

namespace SOLRITO.Perimeter.Contracs
{
    [Serializable]
    public class OvalModel : RectangleModel
    {
        public OvalModel(double x, double y) : base(x, y)
        {
        }

        public override EColumnType ColumnType { get => EColumnType.Oval; }
    }
}
