/*
 * Supplies the 3D view's transparency caption, read from the project resources each time it is
 * read.
 */
using SOLRITO.Contracts.Calculation;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SOLRITO.Graphic3D.Properties;

namespace SOLRITO.Graphic3D
{
    internal class View3DViewModel
    {
        #region Wording

        public string Transparency_Description
        {
            get { return Resources.Transparency; }
        }

        #endregion
    }
}
