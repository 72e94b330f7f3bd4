// Stand-in for Hardcodet.Util.Dependencies: LambdaBinding, a one-way binding from a member chain to a target member.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Reflection;

namespace Hardcodet.Util.Dependencies
{
    /// <summary>
    /// Copies the source value, passed through an optional converter, to the target member at once and
    /// whenever an object of the source chain that implements INotifyPropertyChanged reports that the
    /// member read from it changed. The binding lives as long as it is referenced by the caller.
    /// </summary>
    public class LambdaBinding
    {
        private readonly Func<object> m_source;
        private readonly Func<object, object> m_converter;
        private readonly Func<object> m_targetOwner;
        private readonly MemberInfo m_targetMember;
        private readonly List<KeyValuePair<Func<object>, string>> m_chain = new List<KeyValuePair<Func<object>, string>>();
        private readonly List<KeyValuePair<INotifyPropertyChanged, string>> m_observed = new List<KeyValuePair<INotifyPropertyChanged, string>>();

        private LambdaBinding(LambdaExpression source, LambdaExpression target, Func<object, object> converter)
        {
            m_source = Compile(source.Body);
            m_converter = converter;
            var targetMember = target.Body as MemberExpression
                ?? throw new ArgumentException("The target must be a field or property.", nameof(target));
            m_targetMember = targetMember.Member;
            m_targetOwner = targetMember.Expression == null ? () => null : Compile(targetMember.Expression);
            for (var member = Unwrap(source.Body) as MemberExpression; member?.Expression != null; member = Unwrap(member.Expression) as MemberExpression)
                m_chain.Add(new KeyValuePair<Func<object>, string>(Compile(member.Expression), member.Member.Name));
            Update();
        }

        public static LambdaBinding BindOneWay<T>(Expression<Func<T>> source, Expression<Func<T>> target)
        {
            return new LambdaBinding(source, target, null);
        }

        public static LambdaBinding BindOneWay<TSource, TTarget>(Expression<Func<TSource>> source, Expression<Func<TTarget>> target, Func<TSource, TTarget> converter)
        {
            return new LambdaBinding(source, target, value => converter((TSource)value));
        }

        private static Expression Unwrap(Expression expression)
        {
            return expression is UnaryExpression unary && unary.NodeType == ExpressionType.Convert ? unary.Operand : expression;
        }

        private static Func<object> Compile(Expression expression)
        {
            return Expression.Lambda<Func<object>>(Expression.Convert(expression, typeof(object))).Compile();
        }

        private static object TryGet(Func<object> getter, out bool ok)
        {
            try
            {
                ok = true;
                return getter();
            }
            catch (NullReferenceException)
            {
                ok = false;
                return null;
            }
        }

        private void Update()
        {
            foreach (var observed in m_observed)
                observed.Key.PropertyChanged -= OnSourceChanged;
            m_observed.Clear();
            foreach (var link in m_chain)
            {
                if (TryGet(link.Key, out _) is INotifyPropertyChanged owner)
                {
                    owner.PropertyChanged += OnSourceChanged;
                    m_observed.Add(new KeyValuePair<INotifyPropertyChanged, string>(owner, link.Value));
                }
            }

            object value = TryGet(m_source, out bool sourceOk);
            object target = TryGet(m_targetOwner, out bool targetOk);
            if (!sourceOk || !targetOk || (target == null && !IsStatic(m_targetMember)))
                return;
            if (m_converter != null)
                value = m_converter(value);
            if (m_targetMember is PropertyInfo property)
                property.SetValue(target, value, null);
            else
                ((FieldInfo)m_targetMember).SetValue(target, value);
        }

        private static bool IsStatic(MemberInfo member)
        {
            return member is PropertyInfo property ? property.GetGetMethod(true)?.IsStatic == true : ((FieldInfo)member).IsStatic;
        }

        private void OnSourceChanged(object sender, PropertyChangedEventArgs e)
        {
            foreach (var observed in m_observed)
            {
                if (observed.Key == sender && (string.IsNullOrEmpty(e.PropertyName) || observed.Value == e.PropertyName))
                {
                    Update();
                    return;
                }
            }
        }
    }
}
