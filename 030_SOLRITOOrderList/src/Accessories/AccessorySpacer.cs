/*
 * Holds one spacer order line: a marking and a piece count. The count has a public setter, while
 * the marking can only be changed inside the assembly.
 */
using SOLRITO.Contracts;

namespace SOLRITO.OrderList.Accessories
{
    class AccessorySpacer : IAccessorySpacer
    {
        private int _count = 0;
        private string _marking = string.Empty;

        public AccessorySpacer(string marking, int count)
        {
            _marking = marking;
            _count = count;
        }


        public int Count
        {
            get { return _count; }
            set { _count = value; }
        }

        public string Marking
        {
            get { return _marking; }
            internal set { _marking = value; }
        }
    }
}
