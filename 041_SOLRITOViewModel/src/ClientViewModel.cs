using System.ComponentModel;
using SOLRITO.ViewModel.Ressource;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// ViewModel für die Clients.
    /// </summary>
    public class ClientViewModel : ViewModelBase
    {
        #region Konstruktoren

        /// <summary>
        /// Initializes a new instance of the <see cref="ClientViewModel"/> class.
        /// </summary>
        public ClientViewModel() : base(false,false,false,false) { }

        #endregion
        #region Eigenschaften        

        /// <summary>
        /// Gets the description for project tree.
        /// </summary>
        /// <value>
        /// The project tree_ description.
        /// </value>
        public string ProjectExplorer_Description
        {
            // The base constructor is called with four false flags; this view model holds only
            // static labels.
            get
            {
                return GeneralRessource.ProjectExplorer;
            }
        }

        /// <summary>
        /// Gets the description for project.
        /// </summary>
        /// <value>
        /// The project_ description.
        /// </value>
        public string Project_Description
        {
            get
            {
                return GeneralRessource.Project;
            }
        }

        #endregion

        /// <summary>
        /// Model changes are ignored because every property here is a fixed resource string.
        /// </summary>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            
        }
    }
}
