/*
 * Holds a front and a rear factory and runs each at most once, on the first read of its property;
 * later reads return the cached value.
 */
using System;

namespace Pririra.Graphic3D.Cache
{
    class LazyFrontRearProvider<T> : IFrontRearProvider<T>
    {
        private readonly Lazy<T> m_front;
        private readonly Lazy<T> m_rear;

        public LazyFrontRearProvider(Func<T> frontFactory,
                                     Func<T> rearFactory)
        {
            m_front = new Lazy<T>(frontFactory);
            m_rear = new Lazy<T>(rearFactory);
        }

        public T Front => m_front.Value;
        public T Rear => m_rear.Value;
    }
}
