using SOLRITO.Contracts;
using System.Collections.Generic;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    /// <summary>
    /// Holds the 3D elements of one stud rail.
    /// </summary>
    internal class Rail3D
    {
        private List<StudRailElement3D> _studRailElements = new List<StudRailElement3D>();

        public List<StudRailElement3D> StudRailElements => _studRailElements;

        /// <summary>
        /// Builds one element per rail element geometry; the anchor shapes are shared by the whole
        /// arrangement and looked up by index.
        /// </summary>
        public void Update(IRail3DGeometry rail, List<IAnchorGeometry> anchorGeometries)
        {
            _studRailElements.Clear();

            if (rail?.StudRailElements == null)
                return;

            foreach (var elementGeometry in rail.StudRailElements)
            {
                var element = new StudRailElement3D();
                element.Update(elementGeometry, anchorGeometries);
                _studRailElements.Add(element);
            }
        }
    }
}
