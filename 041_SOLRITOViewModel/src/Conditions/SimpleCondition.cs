/*
 * A condition whose value any caller may set; each set goes through the base setter, so
 * ConditionChanged fires only on a real change.
 */
namespace SOLRITO.ViewModel.Conditions
{
    class SimpleCondition: AConditionBase , ICondition
    {
        public SimpleCondition() 
        {
            
        }

        public new bool Condition 
        {
            [System.Diagnostics.DebuggerStepThrough]
            get => base.Condition;
            [System.Diagnostics.DebuggerStepThrough]
            set => base.Condition = value;
        }
    }
}
