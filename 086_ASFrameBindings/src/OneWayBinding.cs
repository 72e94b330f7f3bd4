/*
 * Builds a one-way link from two member lambdas. The source lambda is compiled and re-run on each
 * update, while the owners of both members are evaluated once, at construction. The binding
 * listens to the source owner's PropertyChanged, filters by the source member name, runs the
 * optional converter and writes the target through reflection. Dispose unhooks the handler, so the
 * source owner no longer holds the binding.
 */
using System;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Reflection;

namespace ASFrame.Bindings
{
    /// <summary>
    /// Copies the source member to the target member whenever the object that holds the source
    /// member reports through INotifyPropertyChanged that this member (or every member, with an
    /// empty name) changed. The first copy happens on change or on ForceTargetUpdate, not on creation.
    /// Both sides are a member read from an object, e.g. () => controller.SlabColor.
    /// </summary>
    public class OneWayBinding<T> : IBinding
    {
        /// <summary>
        /// Holds the whole source expression, so each update re-reads the full chain, e.g.
        /// controller.SlabColor with whatever controller the closure holds at that moment.
        /// </summary>
        private readonly Func<T> m_source;
        private readonly Func<T, T> m_converter;
        private readonly object m_targetOwner;
        private readonly MemberInfo m_targetMember;
        private readonly string m_sourceName;
        /// <summary>
        /// Not readonly because Dispose clears it, which makes a second Dispose do nothing.
        /// </summary>
        private INotifyPropertyChanged m_sourceOwner;

        public OneWayBinding(Expression<Func<T>> source, Expression<Func<T>> target, Func<T, T> converter)
        {
            // Both sides are checked before any field is set or any handler is added, so a
            // rejected expression leaves nothing subscribed.
            MemberExpression sourceMember = MemberOf(source ?? throw new ArgumentNullException(nameof(source)));
            MemberExpression targetMember = MemberOf(target ?? throw new ArgumentNullException(nameof(target)));
            m_source = source.Compile();
            m_converter = converter;
            m_sourceName = sourceMember.Member.Name;
            m_targetMember = targetMember.Member;
            m_targetOwner = OwnerOf(targetMember);
            // Null for a static member or for an owner without change notification; then the
            // target changes only through ForceTargetUpdate.
            m_sourceOwner = OwnerOf(sourceMember) as INotifyPropertyChanged;
            if (m_sourceOwner != null)
            {
                m_sourceOwner.PropertyChanged += OnSourceChanged;
            }
        }

        public void ForceTargetUpdate()
        {
            T value = m_source();
            if (m_converter != null)
            {
                value = m_converter(value);
            }
            // MemberOf admits only properties and fields, so the cast in the else branch holds.
            if (m_targetMember is PropertyInfo property)
            {
                property.SetValue(m_targetOwner, value, null);
            }
            else
            {
                ((FieldInfo)m_targetMember).SetValue(m_targetOwner, value);
            }
        }

        public void Dispose()
        {
            if (m_sourceOwner != null)
            {
                m_sourceOwner.PropertyChanged -= OnSourceChanged;
                m_sourceOwner = null;
            }
        }

        private void OnSourceChanged(object sender, PropertyChangedEventArgs e)
        {
            if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == m_sourceName)
            {
                ForceTargetUpdate();
            }
        }

        private static MemberExpression MemberOf(LambdaExpression expression)
        {
            Expression body = expression.Body;
            // Strips conversions the compiler inserts, e.g. the boxing in () => girder.Height when
            // T is object.
            while (body is UnaryExpression unary && unary.NodeType == ExpressionType.Convert)
            {
                body = unary.Operand;
            }
            if (body is MemberExpression member && (member.Member is PropertyInfo || member.Member is FieldInfo))
            {
                return member;
            }
            throw new ArgumentException("A binding side must be a property or field: " + expression);
        }

        private static object OwnerOf(MemberExpression member)
        {
            return member.Expression == null ? null : Expression.Lambda<Func<object>>(Expression.Convert(member.Expression, typeof(object))).Compile()();
        }
    }
}
