using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace ASFrame.Bindings.Storage
{
    /// <summary>
    /// Keeps bindings alive for their owner, in the order they were added. Clear and Dispose
    /// detach every binding from its source.
    /// </summary>
    public class BindingCollection : IEnumerable<IBinding>, IDisposable
    {
        private readonly List<IBinding> m_bindings = new List<IBinding>();

        public IBinding AddOneWay<T>(Expression<Func<T>> source, Expression<Func<T>> target, Func<T, T> converter = null)
        {
            IBinding binding = new OneWayBinding<T>(source, target, converter);
            m_bindings.Add(binding);
            return binding;
        }

        public void Clear()
        {
            foreach (IBinding binding in m_bindings)
            {
                binding.Dispose();
            }
            m_bindings.Clear();
        }

        public void Dispose()
        {
            Clear();
        }

        public IEnumerator<IBinding> GetEnumerator()
        {
            return m_bindings.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
