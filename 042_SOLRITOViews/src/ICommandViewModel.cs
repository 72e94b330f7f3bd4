namespace SOLRITO.Views
{
    /// <summary>
    /// What a ToolBarCommand asks of its view model; unlike System.Windows.Input.ICommand, it
    /// declares no CanExecuteChanged event.
    /// </summary>
    interface ICommandViewModel
    {
        bool CanExecute(object parameter);
        void Execute(object parameter);
    }
}
