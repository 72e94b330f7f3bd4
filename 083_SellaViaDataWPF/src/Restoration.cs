using System.IO;
using System.Linq;
using System.Windows;

namespace SellaVia.Data.WPF.Restoration
{
    /// <summary>
    /// Offers the newest restoration file at start.
    /// </summary>
    public class Restoration
    {
        /// <summary>
        /// Asks whether the newest file is to be restored: yes returns it, no returns null. The
        /// other files are deleted either way, so each is offered once.
        /// </summary>
        public FileInfo GetRestorationFileInfo(string[] restorationFiles)
        {
            FileInfo newest = restorationFiles?.Select(f => new FileInfo(f)).Where(f => f.Exists).OrderByDescending(f => f.LastWriteTime).FirstOrDefault();
            if (newest == null)
                return null;
            string question = string.Format("The program was not ended normally. Restore the project of {0}?", newest.LastWriteTime);
            bool restore = MessageBox.Show(question, "Restoration", MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes;
            foreach (string file in restorationFiles.Where(f => !restore || f != newest.FullName))
                File.Delete(file);
            return restore ? newest : null;
        }
    }
}
