/*
 * An arrangement result: a success flag plus positioned elements and break points, each exposed as
 * a mutable List.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace HdbZ.Contracts
{
    [TypeConverter(typeof(ExpandableObjectConverter))]

    public interface IHDBZArrangement
    {
        bool IsSuccess { get;}

        List<IHDBZPosition> Elements { get;}

        List<ISimpleHDBZPosition> BreakPoints { get;}
    }
}
