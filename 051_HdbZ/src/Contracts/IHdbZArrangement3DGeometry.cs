/*
 * 3D arrangement geometry that adds the positioned elements and a settable Z offset.
 */
using SOLRITO.Contracts;
using System.Collections.Generic;
using System.ComponentModel;

namespace HdbZ.Contracts
{
    [TypeConverter(typeof(ExpandableObjectConverter))]

    public interface IHdbZArrangement3DGeometry : IArrangement3DGeometry
    {
        List<IHDBZPosition> Elements { get; }
        double OffsetZ { set; get; }
    }
}
