using System;
using System.Linq.Expressions;

namespace ASFrame.Extensions
{
    /// <summary>
    /// Argument guards that throw ArgumentNullException for null and otherwise hand the value back,
    /// so a check and an assignment fit in one line.
    /// </summary>
    public static class GuardExtensions
    {
        public static T ThrowIfNull<T>(this T value, string name)
        {
            if (value == null)
            {
                throw new ArgumentNullException(name);
            }
            return value;
        }

        /// <summary>
        /// The parameter name is read from the expression, e.g. "polygon" for () => polygon.
        /// </summary>
        public static T ThrowIfNull<T>(this T value, Expression<Func<T>> expression)
        {
            return value.ThrowIfNull(NameOf(expression));
        }

        public static T ThrowIfNull<T>(Expression<Func<T>> expression)
        {
            return expression.Compile()().ThrowIfNull(NameOf(expression));
        }

        private static string NameOf<T>(Expression<Func<T>> expression)
        {
            return expression.Body is MemberExpression member ? member.Member.Name : expression.Body.ToString();
        }
    }
}
