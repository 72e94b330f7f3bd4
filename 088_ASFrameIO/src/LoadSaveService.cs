/*
 * Drives open and save through Windows Forms dialogs, while the attached document does the reading
 * and writing and takes its path from FileName. Load(string) and SaveAs(string) set FileName
 * first, call the document and restore the old name on failure, so listeners then see FileName
 * change twice. Load asks SecurityQuestion before its dialog opens. Calls that reach the document
 * throw until one is attached, e.g. through Factory.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace ASFrame.IO
{
    internal class LoadSaveService : ILoadSaveService
    {
        private string m_fileName = string.Empty;

        public event PropertyChangedEventHandler PropertyChanged;

        internal ILoadSaveDocument Document { get; set; }

        public string FileName
        {
            get { return m_fileName; }
            set
            {
                // Null becomes empty. Save's empty check then sends an unnamed document to SaveAs,
                // and setting null on an empty name raises nothing.
                value = value ?? string.Empty;
                if (m_fileName != value)
                {
                    m_fileName = value;
                    OnPropertyChanged("FileName");
                }
            }
        }

        public string Filter { get; set; } = string.Empty;

        public string SaveFileDialogFilter { get; set; } = string.Empty;

        public bool SecurityQuestion()
        {
            if (!RequireDocument().DataChanged())
            {
                return true;
            }
            // Yes goes through Save, which opens the save dialog for an unnamed document;
            // cancelling that dialog returns false, so the caller keeps the data.
            switch (MessageBox.Show("Save the changes to the current project?", Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question))
            {
                case DialogResult.Yes:
                    return Save();
                case DialogResult.No:
                    return true;
                default:
                    return false;
            }
        }

        public bool Load()
        {
            if (!SecurityQuestion())
            {
                return false;
            }
            using (OpenFileDialog dialog = new OpenFileDialog { Filter = Filter, FileName = FileName })
            {
                // Short-circuit: a cancelled dialog returns false without touching the file name.
                return dialog.ShowDialog() == DialogResult.OK && Load(dialog.FileName);
            }
        }

        /// <summary>
        /// Loads without asking; on failure the previous file name is kept.
        /// </summary>
        public bool Load(string fileName)
        {
            string previous = FileName;
            // Set before LoadFile because the document reads the path from FileName.
            FileName = fileName;
            if (!RequireDocument().LoadFile())
            {
                FileName = previous;
                return false;
            }
            OnPropertyChanged("IsFileLoad");
            return true;
        }

        /// <summary>
        /// Without a file name this is SaveAs.
        /// </summary>
        public bool Save()
        {
            // A named save raises no PropertyChanged here; only SaveAs(string) reports
            // FileWasSavedAs.
            return string.IsNullOrEmpty(FileName) ? SaveAs() : RequireDocument().SaveFile();
        }

        public bool SaveAs()
        {
            // E.g. with Filter set and SaveFileDialogFilter empty, the save dialog offers the open
            // filter.
            string filter = string.IsNullOrEmpty(SaveFileDialogFilter) ? Filter : SaveFileDialogFilter;
            using (SaveFileDialog dialog = new SaveFileDialog { Filter = filter, FileName = FileName })
            {
                return dialog.ShowDialog() == DialogResult.OK && SaveAs(dialog.FileName);
            }
        }

        /// <summary>
        /// Saves under the given name; on failure the previous file name is kept.
        /// </summary>
        internal bool SaveAs(string fileName)
        {
            string previous = FileName;
            FileName = fileName;
            if (!RequireDocument().SaveFile())
            {
                FileName = previous;
                return false;
            }
            OnPropertyChanged("FileWasSavedAs");
            return true;
        }

        private ILoadSaveDocument RequireDocument()
        {
            return Document ?? throw new InvalidOperationException("No document is attached to the load/save service.");
        }

        private void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }
}
