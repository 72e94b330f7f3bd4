namespace SOLRITO.Graphic3D
{
    /// <summary>
    /// Flags, so sides combine with OR and can be removed from All with XOR.
    /// </summary>
    internal enum EBoxSide
    {
        /// <summary>
        /// <code>Left = 1 &lt;&lt; 0</code>
        /// </summary>
        Left = 1 << 0,
        /// <summary>
        /// <code>Right = 1 &lt;&lt; 1</code>
        /// </summary>
        Right = 1 << 1,
        /// <summary>
        /// <code>Front = 1 &lt;&lt; 2</code>
        /// </summary>
        Front = 1 << 2,
        /// <summary>
        /// <code>Rear = 1 &lt;&lt; 3</code>
        /// </summary>
        Rear = 1 << 3,

        /// <summary>
        /// <code>Top = 1 &lt;&lt; 4</code>
        /// </summary>
        Top = 1 << 4,
        /// <summary>
        /// <code>Bottom = 1 &lt;&lt; 5</code>
        /// </summary>
        Bottom = 1 << 5,

        /// <summary>
        /// <code>All = Left | Right | Front | Rear | Top | Bottom</code>
        /// </summary>
        All = Left | Right | Front | Rear | Top | Bottom
    }
}
