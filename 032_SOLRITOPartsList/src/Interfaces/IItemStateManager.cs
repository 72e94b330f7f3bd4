/*
 * Declares a single callback, taking one PartsList tree item, through which implementers refresh
 * item states.
 */
using SOLRITO.PartsList.ViewModel;

namespace SOLRITO.PartsList.Interfaces
{
    interface IItemStateManager
    {
        void RefreshItemStates(TreeViewItemViewModel item);
    }
}
