/*
 * Holds one front of the generator: a point index list plus its index, area and jump count. An
 * opening flag flips the sign of the area it reports.
 */
using System.Collections.Generic;

namespace SellaVia.NetGen
{
    class NetGenFront : INetGenFront
    {
        private int index;
        private double area;
        private int lineJumpCount;

        public List<int> PointIndices
        {
            get { return pointIndices; }
        }
        /// <summary>
        /// The index of the front for the levetly structure of Netgenerator
        /// </summary>
        public int Index
        {
            get { return index; }
            set { index = value; }
        }

        public double Area
        {
            // The stored area is multiplied by openingFactor, so an opening front with stored area
            // 5 reports -5.
            get { return area * openingFactor; }
            set { area = value; }
        }

        public int LineJumpCount
        {
            get { return lineJumpCount; }
            set { lineJumpCount = value; }
        }

        public bool IsOpening
        {
            get { return openingFactor == -1; }
            // True sets openingFactor to -1 and false sets it to 1; the getter only tests for -1.
            set { openingFactor = value ? -1 : 1; }
        }

        private List<int> pointIndices = new List<int>();
        /// <summary>
        /// Starts at 1, so a new front is not an opening and reports its area unchanged.
        /// </summary>
        private int openingFactor = 1;
    }

}
