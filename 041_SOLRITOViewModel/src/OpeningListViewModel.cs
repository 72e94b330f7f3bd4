/*
 * Shows the geometry's opening list as a bindable collection of OpeningViewModel items, each
 * holding its position index, and offers commands that add, insert, remove and clear openings. The
 * commands change only the model list in Position.Geometry.OpeningsList. The view collection is
 * refilled in ModelPropertyChanged when a matching property change arrives, and view models that
 * leave it through removal or replacement are disposed by the CollectionChanged handler. Selecting
 * an item moves focus through the focus service, unfocusing the previous item first. Removing and
 * clearing both ask for a yes/no confirmation.
 */
using ASFrame.Windows.ViewModels;
using SOLRITO.Project;
using SOLRITO.Contracts;
using SOLRITO.ViewModel.Ressource;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace SOLRITO.ViewModel
{
    public class OpeningListViewModel : ViewModelBase, IViewModel, IFocusableCommandProvider
    {
        /// <summary>
        /// Builds the first collection from the model list, passing each opening its list position
        /// as index, then wires the commands and resolves the focus service.
        /// </summary>
        public OpeningListViewModel() : base()
        {
            OpeningList openingLst = Position.Geometry.OpeningsList;
            var opengs = new System.Collections.ObjectModel.ObservableCollection<OpeningViewModel>();
            for (int i = 0; i < openingLst.Count; i++)
            {
                opengs.Add(new OpeningViewModel(Position.Geometry.OpeningsList[i], i));
            }
            // Assigning through the property rather than the field attaches OnOpeningsChanged, so
            // view models removed later are disposed.
            Openings = opengs; //Convert the opening list to the ViewModel
            // Each command pairs a can-execute predicate with an action; both receive the command
            // parameter, which for Remove is the current selection.
            AddCommand = new ActionCommand(new System.Predicate<object>(this.CanAddExecute), new System.Action<object>(this.ExecuteAdd));
            RemoveCommand = new ActionCommand(new System.Predicate<object>(this.CanRemoveExecute), new System.Action<object>(this.ExecuteRemove));
            InsertCommand = new ActionCommand(new System.Predicate<object>(this.CanInsertExecute), new System.Action<object>(this.ExecuteInsert));
            ClearCommand = new ActionCommand(new System.Predicate<object>(this.CanClearExecute), new System.Action<object>(this.ExecuteClear));
            GotFocusCommand = new ActionCommand(executeGotFocus);
            LostFocusCommand = new ActionCommand(executeLostFocus);
            FocusService = getService<IFocusService>();
        }

        protected IFocusService FocusService { get; set; }
        public string Geometry_Header => GeometryRessource.Geometry;

        /// <summary>
        /// Wraps the main linear unit symbol in brackets, so a symbol "m" gives "[m]".
        /// </summary>
        public string LinearMeasureUnit => $"[{MeasurementService.MainLinearUnit.Symbol}]";

        public string Openings_Description => GeometryRessource.Openings;

        public string Add_Description => GeometryRessource.Add;

        public string Remove_Description => GeometryRessource.Remove;

        public string Insert_Description => GeometryRessource.Insert;

        public string Clear_Description => GeometryRessource.Clear;

        /// <summary>
        /// Each coordinate column (dx, dy, xs, ys) has a description, a name, an index and a
        /// tooltip; description and index are empty strings and the name is fixed text.
        /// </summary>
        public string dx_Description => string.Empty;

        public string dx_Name => "dx=dd";

        public string dx_Index => string.Empty;

        public string dx_ToolTip => GeometryRessource.DiameterOrSizeInXDirection;

        public string dy_Description => string.Empty;

        public string dy_Name => "dy";

        public string dy_Index => string.Empty;

        public string dy_ToolTip => GeometryRessource.SizeInYDirection;

        public string xs_Description => string.Empty;

        public string xs_Name => "xs";

        public string xs_Index => string.Empty;

        public string xs_ToolTip => GeometryRessource.PositionInXDirection;

        public string ys_Description => string.Empty;

        public string ys_Name => "ys";

        public string ys_Index => string.Empty;

        public string ys_ToolTip => GeometryRessource.PositionInYDirection;

        public ICommand AddCommand { get; protected set; }

        public ICommand RemoveCommand { get; protected set; }

        public ICommand InsertCommand { get; protected set; }

        public ICommand ClearCommand { get; protected set; }

        public ICommand GotFocusCommand { get; private set; }

        public ICommand LostFocusCommand { get; private set; }

        ObservableCollection<OpeningViewModel> m_openings;

        OpeningViewModel m_SelectedItem;

        /// <summary>
        /// The item last passed to FocusService.Focus, kept so it can still be unfocused after
        /// SelectedItem has changed.
        /// </summary>
        OpeningViewModel m_FocusedElement;

        public ObservableCollection<OpeningViewModel> Openings
        {
            get
            {
                return m_openings;
            }
            set
            {
                // Setting the same instance again does nothing; otherwise the handler moves from
                // the old collection to the new one, so a replaced collection no longer disposes
                // items.
                if (value != m_openings)
                {
                    if (m_openings != null)
                    {
                        m_openings.CollectionChanged -= new NotifyCollectionChangedEventHandler(OnOpeningsChanged);
                    }
                    m_openings = value;
                    if (m_openings != null)
                    {
                        m_openings.CollectionChanged += new NotifyCollectionChangedEventHandler(OnOpeningsChanged);
                    }
                    OnPropertyChanged("Openings");
                }
            }
        }

        public OpeningViewModel SelectedItem
        {
            get
            {
                return m_SelectedItem;
            }
            set
            {
                // There is no equality check, so setting even the same item runs unfocus and then
                // focus again.
                m_SelectedItem = value;
                SetOpeningFocus();
            }
        }

        /// <summary>
        /// A property name equal to "IModel", or containing "openinglist" in any letter case,
        /// rebuilds the whole collection so that every index matches its list position; a name
        /// containing "Opening." only refreshes focus.
        /// </summary>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (string.Equals(e.PropertyName, "IModel")
                || e.PropertyName.ToLower().Contains("openinglist"))
            {

                Openings.Clear();
                for (int i = 0; i < Position.Geometry.OpeningsList.Count; i++)
                {
                    Openings.Add(new OpeningViewModel(Position.Geometry.OpeningsList[i], i));
                }
                // Makes WPF query CanExecute again, so Remove and Clear are enabled or disabled to
                // match the new number of openings.
                CommandManager.InvalidateRequerySuggested();
            }
            else if (e.PropertyName.Contains("Opening."))
            {
                SetOpeningFocus();
            }
        }

        public bool CanAddExecute(object parameter)
        {
            if (Position == null || Position.Geometry == null)
            { return false; }
            else if (Position.Geometry.OpeningsList == null)
            { return false; }
            else { return true;}
        }

        /// <summary>
        /// The parameter must be an enumerable with at least one OpeningViewModel, such as a list
        /// of selected rows; a null, empty or non-enumerable parameter disables removal, as does an
        /// empty model list.
        /// </summary>
        public bool CanRemoveExecute(object parameter)
        {
            if (Position == null || Position.Geometry == null)
            { return false; }
            OpeningList openingList = Position.Geometry.OpeningsList;
            System.Collections.IEnumerable currentSelection = parameter as System.Collections.IEnumerable;
            return ((openingList != null) && (openingList.Count > 0) && (currentSelection != null) && currentSelection.OfType<OpeningViewModel>().Count() > 0) ? true : false;
        }

        public bool CanInsertExecute(object parameter)
        {
            if (Position == null || Position.Geometry == null)
            { return false; }
            else if (Position.Geometry.OpeningsList == null)
            { return false; }
            else { return true; }
        }

        /// <summary>
        /// Clearing is allowed only while the model list holds at least one opening.
        /// </summary>
        public bool CanClearExecute(object parameter)
        {
            if (Position == null || Position.Geometry == null)
            { return false; }
            OpeningList openingList = Position.Geometry.OpeningsList;
            return ((openingList != null) && (openingList.Count > 0)) ? true : false;
        }

        /// <summary>
        /// Only the model gets the new opening; the view collection is not touched here and is
        /// refilled by ModelPropertyChanged.
        /// </summary>
        public void ExecuteAdd(object parameter)
        {
            Position.Geometry.OpeningsList.Add(new Opening());
        }

        /// <summary>
        /// After a Yes answer, the parameter is read as an IList and its openings are copied into a
        /// list first, so every selected opening is gathered before any is removed from the model.
        /// </summary>
        public void ExecuteRemove(object parameter)
        {
            if (getUserResponse(GeometryRessource.MessageBoxRemovingOpeningsText, GeometryRessource.Remove))
            {
                (parameter as System.Collections.IList)
                .OfType<OpeningViewModel>()
                .Select(o => o.Opening)
                .ToList()
                .ForEach(o => Position.Geometry.OpeningsList.Remove(o));
            }
        }

        public void ExecuteInsert(object parameter)
        {
            // With no opening passed in, a new view model at index 0 is used for the position: the
            // new opening goes before the selected one, or first.
            OpeningViewModel opening = (parameter as OpeningViewModel) ?? new OpeningViewModel(new Opening(), 0);
            // Inserting at the given index puts the new opening before it: with index 2, the new
            // opening takes position 2 and the old one moves to 3.
            Position.Geometry.OpeningsList.Insert(opening.Index, new Opening());
        }

        public void ExecuteClear(object parameter)
        {
            // After a Yes answer, every opening in the model list is removed.
            if (getUserResponse(GeometryRessource.DoYouWantToDeleteAllMarkedOpenings, GeometryRessource.Clear))
            {
                Position.Geometry.OpeningsList.Clear();
            }
        }

        /// <summary>
        /// Only removal and replacement events carry OldItems; each view model in them is disposed
        /// once it leaves the collection.
        /// </summary>
        private void OnOpeningsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.OldItems != null)
            {
                e.OldItems.OfType<OpeningViewModel>().ToList().ForEach(vm =>
                {
                    vm.Dispose();
                });
            }
        }

        /// <summary>
        /// Shows a modal message box and returns true only when the user answers Yes.
        /// </summary>
        protected bool getUserResponse(string message, string header)
        {
            return (MessageBox.Show(message, header, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes);
        }
        /// <summary>
        /// Unfocuses the previously focused opening and then focuses the current selection, passing
        /// the index as text, so the item at position 3 is sent as "3". A null selection only
        /// unfocuses.
        /// </summary>
        private void SetOpeningFocus()
        {
            if (m_FocusedElement != null)
            {
                FocusService.UnFocus(m_FocusedElement.Opening, m_FocusedElement.Index.ToString());
                m_FocusedElement = null;
            }
            if (m_SelectedItem != null)
            {
                m_FocusedElement = m_SelectedItem;
                FocusService.Focus(m_FocusedElement.Opening, m_FocusedElement.Index.ToString());
            }
        }
        void executeGotFocus(object parameter)
        {

        }

        void executeLostFocus(object parameter)
        {

        }

    }
}
