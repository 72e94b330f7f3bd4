using System.ComponentModel;

namespace ASFrame.IO
{
    /// <summary>
    /// Open, save and save-as with file dialogs for one document. PropertyChanged reports
    /// "FileName", "IsFileLoad" after a successful load and "FileWasSavedAs" after a save-as.
    /// </summary>
    public interface ILoadSaveService : INotifyPropertyChanged
    {
        string FileName { get; set; }

        /// <summary>
        /// File dialog filter for opening, and for saving when SaveFileDialogFilter is empty.
        /// </summary>
        string Filter { get; set; }

        string SaveFileDialogFilter { get; set; }

        /// <summary>
        /// True when the current data may be dropped: nothing changed, the user saved it, or chose
        /// not to save it. False when the user cancels or the save fails.
        /// </summary>
        bool SecurityQuestion();

        bool Load();

        bool Load(string fileName);

        bool Save();

        bool SaveAs();
    }
}
