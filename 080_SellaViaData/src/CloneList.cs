using System;
using System.Collections.Generic;

namespace SellaVia.Data
{
    /// <summary>
    /// A list whose Clone copies every item that can be cloned and keeps the others.
    /// </summary>
    [Serializable]
    public class CloneList<T> : List<T>, ICloneable
    {
        public CloneList<T> Clone()
        {
            var copy = new CloneList<T>();
            foreach (T item in this)
            {
                copy.Add(item is ICloneable cloneable ? (T)cloneable.Clone() : item);
            }
            return copy;
        }

        object ICloneable.Clone()
        {
            return Clone();
        }
    }
}
