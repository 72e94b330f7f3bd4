using SellaVia.Data;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.ViewModel.Ressource;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the project page: the name of the project. A new or loaded project raises
    /// Update, so the page shows it.
    /// </summary>
    public class ProjectViewModel : ViewModelBase
    {
        private readonly StructureData m_data = ApplicationServices.getSingletonService<IDataElementService>().Root;

        public ProjectViewModel()
            : base(false, false, false, false)
        {
            m_data.PropertyChanged += (sender, e) => OnUpdate();
        }

        public string Project_Description => GeneralRessource.Project;

        public string Project_Value
        {
            get { return m_data.Project.Text; }
            set { m_data.Project.Text = value; }
        }
    }
}
