using System.ComponentModel;
using SOLRITO.ViewModel.Ressource;
using SellaVia.Data;
using SOLRITO.Contracts;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// ViewModel for a component.
    /// </summary>
    public class ComponentViewModel : ViewModelBase
    {
        #region Members

        /// <summary>
        /// Private field for structure component.
        /// </summary>
        private StructureComponent structureComponent;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="ComponentViewModel"/> class.
        /// </summary>
        public ComponentViewModel()
        {
            // The selected element may not be a StructureComponent, leaving the field null; the
            // getters then return an empty string.
            structureComponent = (getService<IDataElementService>().Root.SelectedElement as StructureComponent);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the description for component;
        /// </summary>
        /// <value>
        /// The component_ description.
        /// </value>
        public string Component_Description
        {
            get
            {
                return GeneralRessource.Component;
            }
        }

        /// <summary>
        /// Gets the description for designation.
        /// </summary>
        /// <value>
        /// The designation_ description.
        /// </value>
        public string Designation_Description
        {
            get
            {
                return GeneralRessource.Designation;
            }
        }

        /// <summary>
        /// Gets the description for description.
        /// </summary>
        /// <value>
        /// The description_ description.
        /// </value>
        public string Description_Description
        {
            get
            {
                return GeneralRessource.Description;
            }
        }

        /// <summary>
        /// Gets or sets the designation.
        /// </summary>
        /// <value>
        /// The designation.
        /// </value>
        public string Designation
        {
            get
            {
                if (structureComponent == null)
                    return "";
                else
                    return structureComponent.Text;
            }
            set
            {
                // The setters do nothing when no component is selected.
                if (structureComponent != null && structureComponent.Text != value)
                {
                    structureComponent.Text = value;
                    OnPropertyChanged("Designation");
                }
            }
        }

        /// <summary>
        /// Gets or sets the description.
        /// </summary>
        /// <value>
        /// The description.
        /// </value>
        public string Description
        {
            get
            {
                if (structureComponent == null)
                    return "";
                else
                    return structureComponent.Comment;
            }
            set
            {
                if (structureComponent != null && structureComponent.Comment != value)
                {
                    structureComponent.Comment = value;
                    OnPropertyChanged("Description");
                }
            }
        }
        #endregion
        #region ViewModelBase Members

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                    structureComponent = (getService<IDataElementService>().Root.SelectedElement as StructureComponent);
                    // Unlike the "StructureComponent" case, no notification is raised when the new
                    // selection is not a component, so the view keeps the previous texts.
                    if (structureComponent == null) return;
                    OnPropertyChanged("Designation");
                    OnPropertyChanged("Description");
                    break;
                case "StructureComponent":
                    structureComponent = (getService<IDataElementService>().Root.SelectedElement as StructureComponent);
                    OnPropertyChanged("Designation");
                    OnPropertyChanged("Description");
                    break;
                // Only the designation follows a text change; the description is not refreshed
                // here.
                case "SellaVia.Data.StructureComponent.TextChanged":
                    OnPropertyChanged("Designation");
                    break;
            }
        }

        #endregion
    }
}
