using SOLRITO.Contracts;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// Wrapper to show Readable names of ELatticeGriderType in gui
    /// </summary>
    public class LatticeGriderTypeWrapper
    {
        #region Members

        /// <summary>
        /// PRivate field for reaction type.
        /// </summary>
        private ELatticeGriderType latticeGriderType;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="LatticeGriderTypeWrapper"/> class.
        /// </summary>
        /// <param name="griderType">Type of the grider.</param>
        public LatticeGriderTypeWrapper(ELatticeGriderType griderType)
        {
            // The wrapper only holds the enum value; it exposes no separate display text.
            latticeGriderType = griderType;
        }

        #endregion

        #region Properties

        #endregion

        /// <summary>
        /// Gets the type of the lattice grider.
        /// </summary>
        /// <value>
        /// The type of the lattice grider.
        /// </value>
        public ELatticeGriderType LatticeGriderType
        {
            get
            {
                return latticeGriderType;
            }
        }
    }
}
