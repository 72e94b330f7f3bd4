/*
 * Exposes a case number, a project position, a virtual slab and support, and an obsolete refresh.
 */
namespace SOLRITO.Graphic3D
{
    using SOLRITO.Project;
    using System;

    public interface IGeometry
    {
        [Obsolete]
        void refresh();

        int Case { get; }

        HDBPosition Position { get; }

        IVirtualSlab VirtualSlab { get; }

        IVirtualSupport VirtualSupport { get; }
    }
}
