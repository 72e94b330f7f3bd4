/*
 * A slab in 3D coordinates that reports which of its six sides are open and gives its openings as
 * point lists with a count. It also has two angles, a settable column support and a write-only
 * position.
 */
using System;
using System.Collections.Generic;
using SOLRITO.Project;
using SellaVia.Math;

namespace SOLRITO.Graphic3D
{
    public interface IVirtualSlab : IVirtualObject3D
    {
        Boolean FrontOpen { get; }
        Boolean RearOpen { get; }
        Boolean LeftOpen { get; }
        Boolean RightOpen { get; }
        Boolean TopOpen { get; }
        Boolean BottomOpen { get; }
        int OpeningsCount { get; }
        List<List<PointD>> Openings { get; }

        IVirtualSupport Column { get; set; }
        Double AngleC { get; }
        Double AngleE { get; }

        HDBPosition Position
        {
            set;
        }
    }
}
