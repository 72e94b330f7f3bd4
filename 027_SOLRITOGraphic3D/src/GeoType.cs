namespace SOLRITO.Graphic3D
{
    using System;

    /// <summary>
    /// Enum GeoType
    /// </summary>
    public enum GeoType
    {
        /// <summary>
        /// The box
        /// </summary>
        Box,
        /// <summary>
        /// The edge
        /// </summary>
        Edge,
        /// <summary>
        /// The oval
        /// </summary>
        Oval
    }
}
