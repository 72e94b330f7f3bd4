/*
 * Extends the lazy front/rear pair with a top value built the same way: its factory runs only on
 * the first read of Top, and the result is kept.
 */
using System;

namespace Pririra.Graphic3D.Cache
{
    class LazyFrontRearTopProvider<T> : LazyFrontRearProvider<T>, IFrontRearTopProvider<T>
    {
        private readonly Lazy<T> m_top;
        public LazyFrontRearTopProvider(Func<T> frontFactory, 
                                        Func<T> rearFactory, 
                                        Func<T> topFactory)
                          : base(frontFactory, rearFactory)
        {
            m_top = new Lazy<T>(topFactory);
        }
        public T Top => m_top.Value; 
    }
}
