namespace SOLRITO.ViewModel
{
    using SOLRITO.Contracts.HDBS;

    /// <summary>The loads of one side of an HDB-S support.</summary>
    public abstract class StaticLoadsSSideInputControlViewModel : ViewModelBaseSolritoS
    {
        protected StaticLoadsSSideInputControlViewModel(ILoadValues values, bool isLeftSlab)
        {
            Values = values;
            IsLeftSlab = isLeftSlab;
        }

        public ILoadValues Values { get; }

        public bool IsLeftSlab { get; }
    }

    /// <summary>Marks the panel of the left side.</summary>
    public interface IViewModelHDBSLeft
    {
    }

    /// <summary>Marks the panel of the right side.</summary>
    public interface IViewModelHDBSRight
    {
    }
}
