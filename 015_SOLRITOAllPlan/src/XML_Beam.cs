/*
 * Holds a beam outline as a list of points; Points returns the live list, so callers add and read
 * points in place.
 */
using System;
using System.Collections.Generic;
using SellaVia.Math;
using SOLRITO.AllPlan.Contracts;

namespace SOLRITO.AllPlan
{
    [Serializable]
    class XML_Beam : IXML_Beam
    {
        private List<PointD> _points = new List<PointD>();        
        public List<PointD> Points { get { return _points; } }
    }
}
