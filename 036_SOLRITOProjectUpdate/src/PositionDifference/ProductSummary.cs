/*
 * Counts how often each product name occurs, as a multiset keyed by name. Two summaries are equal
 * when they hold the same names with the same counts.
 */
namespace SOLRITO.Project.Update.PositionDifference
{
    using System.Collections.Generic;

    internal sealed class ProductSummary : System.IEquatable<ProductSummary>
    {
        private readonly Dictionary<string, int> m_dictionary;

        public ProductSummary()
        {
            m_dictionary = new Dictionary<string, int>();
        }

        public IEnumerable<string> Products
        { 
            get
            {
                return m_dictionary.Keys;
            } 
        }

        /// <summary>
        /// A missing product reads as 0 instead of throwing.
        /// </summary>
        public int this[string product]
        {
            get 
            {
                int number;
                m_dictionary.TryGetValue(product, out number);
                return number;
            }
        }

        public override bool Equals(object obj)
        {
            if (this == obj)
            {
                return true;
            }

            if (obj is ProductSummary)
            {
                return this.Equals((ProductSummary)obj);
            }
            else
            {
                // Objects that are not summaries fall back to reference equality.
                return base.Equals(obj);
            }
        }

        /// <summary>
        /// The XOR of every key hash and count does not depend on enumeration order, so equal
        /// summaries hash alike.
        /// </summary>
        public override int GetHashCode()
        {
            int hashCode = 0;
            foreach (var key in m_dictionary.Keys)
            {
                hashCode = hashCode ^ key.GetHashCode() ^ m_dictionary[key];
            }

            return hashCode;
        }

        public bool Equals(ProductSummary other)
        {
            // Add only stores counts of at least 1, so a key missing from other reads 0 and fails
            // the match. With equal sizes this makes both key sets equal: {A:2, B:1} against {A:2,
            // C:1} fails on B, 1 against 0.
            if (m_dictionary.Count != other.m_dictionary.Count)
            {
                return false;
            }

            bool equals = true;
            foreach (var key in m_dictionary.Keys)
            {
                equals &= this[key] == other[key];
                if (!equals)
                {
                    break;
                }
            }

            return equals;
        }

        /// <summary>
        /// A repeated name raises its count instead of adding an entry, so adding "X" twice gives
        /// X:2.
        /// </summary>
        public void Add(string product)
        {
            if (m_dictionary.ContainsKey(product))
            {
                m_dictionary[product] = m_dictionary[product] + 1;
                return;
            }
            else
            {
                m_dictionary.Add(product, 1);
            }
        }

        public void Clear()
        {
            m_dictionary.Clear();
        }
    }
}
