namespace SOLRITO.PARTcommunity
{
    /// <summary>
    /// Refreshes the states of a tree view item.
    /// </summary>
    interface IItemStateManager
    {
        void RefreshItemStates(TreeViewItemViewModel item);
    }
}
