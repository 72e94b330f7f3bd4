/*
 * Serializable mesh data: a mesh is a list of finite elements. Each element holds its corners, its
 * reinforcement region and material numbers, four xsi and eta values, and a center that GetCenter
 * derives from the corners.
 */
using SOLRITO.AllPlan.Contracts;
using SellaVia.Math;
using System;
using System.Collections.Generic;

namespace SOLRITO.AllPlan
{
    [Serializable]
    internal class XML_Mesh : IXML_Mesh
    {
        private List<IXML_FEM_Element> _femElements = new List<IXML_FEM_Element>();

        public List<IXML_FEM_Element> FEM_Elements { get => _femElements; }
    }

    [Serializable]
    internal class XML_FEM_Element : IXML_FEM_Element
    {
        private List<PointD> _points = new List<PointD>();
        private PointD _center = new PointD();
        public List<PointD> Points { get => _points; }

        public int ReinforcementRegionNo { get; set; }

        public int MaterialNo { get; set; }

        public double xsiT { get; set; }

        public double etaT { get; set; }

        public double xsiB { get; set; }

        public double etaB { get; set; }

        public PointD Center { get => _center; }

        /// <summary>
        /// Writes the centroid into the existing Center instance, so references taken earlier see
        /// it. Call this after the corners are filled.
        /// </summary>
        public void GetCenter()
        {
            double x = 0;
            double y = 0;
            Geo.CentroidXY(_points, ref x, ref y);
            _center.X = x;
            _center.Y = y;
        }
        public bool IsMeshInArea(PointD point, double r)
        {
            // Checks corners only, inclusive of r. An element whose corners all lie outside the
            // circle gives false, and so does an element with no points.
            foreach (PointD item in _points)
            {
                if (Math.Sqrt(Math.Pow(item.X - point.X, 2) + Math.Pow(item.Y - point.Y, 2)) <= r)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
