using System;
using System.Collections.Generic;

namespace ASFrame.Extensions
{
    /// <summary>
    /// Equality given by a delegate. The hash code is the same for all values, so a predicate with
    /// a tolerance stays consistent in hashed collections.
    /// </summary>
    public class DelegateEqualityComparer<T> : IEqualityComparer<T>
    {
        private readonly Func<T, T, bool> m_equals;

        public DelegateEqualityComparer(Func<T, T, bool> equals)
        {
            m_equals = equals.ThrowIfNull("equals");
        }

        public bool Equals(T x, T y)
        {
            return m_equals(x, y);
        }

        public int GetHashCode(T obj)
        {
            return 0;
        }
    }
}
