/*
 * A placed element: the IHDBZ plus its bounds, contour, two perimeter points and motion corridors.
 * It can be cloned, translated, rotated and refreshed.
 */
using SOLRITO.Contracts;
using SellaVia.Math;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace HdbZ.Contracts
{
    [TypeConverter(typeof(ExpandableObjectConverter))]

    public interface IHDBZPosition: IComparable<ISimpleHDBZPosition>, ISimpleHDBZPosition
    {
        IHDBZ Element { get; }

        RectangleF Bounds { get; }

        List<Vector2D> BoundsContur { get; }

        Vector2D PerimeterPoint2 { get; }
        Vector2D PerimeterPoint1 { get; }        

        IMotionCorridors<IHDBZPosition> MotionCorridors { get; set; }

        IHDBZPosition Clone();

        void Translate(double x, double y);

        void Rotate(double rotationangle);

        void Refresh();
    }
}
