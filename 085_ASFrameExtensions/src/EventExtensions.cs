using System;
using System.ComponentModel;
using System.Linq.Expressions;

namespace ASFrame.Extensions
{
    public static class EventExtensions
    {
        /// <summary>
        /// Builds the event arguments for the property named by the expression, e.g.
        /// o => o.Layout gives "Layout"; a boxing conversion around the member is skipped.
        /// </summary>
        public static PropertyChangedEventArgs CreatePropertyChangedArgs<T>(Expression<Func<T, object>> property)
        {
            Expression body = property.ThrowIfNull("property").Body;
            if (body is UnaryExpression unary && (unary.NodeType == ExpressionType.Convert || unary.NodeType == ExpressionType.ConvertChecked))
            {
                body = unary.Operand;
            }
            if (!(body is MemberExpression member))
            {
                throw new ArgumentException("The expression must name a property.", nameof(property));
            }
            return new PropertyChangedEventArgs(member.Member.Name);
        }
    }
}
