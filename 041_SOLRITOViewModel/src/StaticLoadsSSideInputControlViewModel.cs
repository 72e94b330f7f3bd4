/*
 * Splits the shared static-loads view model into left and right variants that add no behaviour and
 * differ only in which marker interface they implement.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;


namespace SOLRITO.ViewModel
{
    #region Left

    public class StaticLoadsSSideInputControlViewModelLeft : StaticLoadsSSideInputControlViewModel, IViewModelHDBSLeft
    {
        /// <summary>
        /// Passes the values and the slab flag to the base unchanged.
        /// </summary>
        public StaticLoadsSSideInputControlViewModelLeft(ILoadValues values, bool isLeftSlab) : base(values, isLeftSlab)
        {
        }
    }

    #endregion

    #region Right
    public class StaticLoadsSSideInputControlViewModelRight : StaticLoadsSSideInputControlViewModel, IViewModelHDBSRight
    {
        /// <summary>
        /// The slab flag is taken as given and not set from this class being the right variant.
        /// </summary>
        public StaticLoadsSSideInputControlViewModelRight(ILoadValues values, bool isLeftSlab) : base(values, isLeftSlab)
        {
        }
    }

    #endregion
}
