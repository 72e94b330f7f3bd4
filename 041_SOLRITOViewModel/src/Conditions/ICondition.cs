/*
 * Contract for a read-only boolean condition that announces its changes through ConditionChanged.
 */
using System;
namespace SOLRITO.ViewModel.Conditions
{
    public interface ICondition
    {
        event EventHandler ConditionChanged;

        bool Condition { get; }
    }
}
