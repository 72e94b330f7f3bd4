namespace SOLRITO.ViewModel
{
    using System;
    using SOLRITO.Contracts;
    using SOLRITO.Project;
    using SOLRITO.ViewModel.Ressource;
    using SellaVia.Data;

    /// <summary>
    /// The view model of the project page: the name of the project. A new or opened project
    /// (the data select anew) and a change of the data raise Update, so the page shows it.
    /// </summary>
    public class ProjectViewModel : ViewModelBase
    {
        private readonly StructureData m_data;

        public ProjectViewModel()
            : base(false, false, false, false)
        {
            m_data = ApplicationServices.getSingletonService<IDataElementService>().Root;
            m_data.PropertyChanged += (sender, e) => OnUpdate();
            m_data.SelectedElementChanged += (sender, e) => OnUpdate();
        }

        public string Project_Description
        {
            get { return GeneralRessource.Project; }
        }

        public string Project_Value
        {
            get { return m_data.Project.Text; }
            set { m_data.Project.Text = value; }
        }
    }
}
