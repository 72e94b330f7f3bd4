namespace SOLRITO.Graphic3D
{
    using System;

    /// <summary>
    /// Represents a method that will handle the triangulated event.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The event data.</param>
    public delegate void TriangulatedEventHandler(object sender, EventArgs e);
}
