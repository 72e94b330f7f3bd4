/*
 * Holds a boolean condition that only derived classes can set, and raises ConditionChanged
 * whenever a set actually changes the stored value.
 */
using System;
namespace SOLRITO.ViewModel.Conditions
{
    abstract class AConditionBase : ICondition
    {
        /// <summary>
        /// The empty delegate lets the setter raise the event without a null check.
        /// </summary>
        public event EventHandler ConditionChanged = delegate { };
        public AConditionBase()
        {
        }

        private bool m_condition;

        public bool Condition
        {
            [System.Diagnostics.DebuggerStepThrough]
            get { return m_condition; }
            [System.Diagnostics.DebuggerStepThrough]
            protected set
            {
                if (value != m_condition)
                {
                    m_condition = value;
                    ConditionChanged(this, EventArgs.Empty);
                }
            }
        }
    }
}
