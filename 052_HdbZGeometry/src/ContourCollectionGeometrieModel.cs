/*
 * Wraps a mutable list of polygon contours and enumerates it. Both enumerators delegate to
 * whatever collection Contours holds, and subclasses may replace it through the protected setter.
 */
using System.Collections;
using System.Collections.Generic;
using ASFrame.Extensions;
using SOLRITO.Contracts.Geometry;

namespace HdbZ.Geometry
{
    public class ContourCollectionGeometrieModel : IEnumerable<IPolygon>
    {
        public ContourCollectionGeometrieModel()
        {
            this.Contours = new List<IPolygon>();
        }

        public ContourCollectionGeometrieModel(IEnumerable<IPolygon> contours)
        {
            // Copies the element references into a new list; a null sequence throws.
            this.Contours = new List<IPolygon>(contours);
        }
        
        public ICollection<IPolygon> Contours { get; protected set; }
        
        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        public IEnumerator<IPolygon> GetEnumerator()
        {
            return this.Contours.GetEnumerator();
        }
    }
}
