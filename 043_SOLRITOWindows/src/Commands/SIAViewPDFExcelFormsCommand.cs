/*
 * Opens an order form or data sheet in the language of the user interface. A parameter name such
 * as PDFOrderFromSOLRITO gets a language code in front to form a key into a fixed table of file
 * names. The matching file is looked for in a Forms folder beside the executable, and the shell
 * opens it. Any failure along the way is shown to the user in an error box and is not thrown.
 */
using SOLRITO.Windows.Properties;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using System.Windows.Input;

namespace SOLRITO.Windows.Commands
{
	public class SIAViewPDFExcelFormsCommand : ICommand
	{
		/// <summary>
		/// Keys are a language code, a dash and a parameter name. German, Italian and French each
		/// have eight entries, and some file names are shared between languages.
		/// </summary>
		private Dictionary<string, string> fileNames = new Dictionary<string, string>();

		public SIAViewPDFExcelFormsCommand()
		{ 
			fileNames.Add("DE-PDFOrderFromSOLRITO", "formulare_solrito.pdf");
			fileNames.Add("DE-PDFOrderFromShearRail", "formulare_riss_duebel.pdf");
			fileNames.Add("DE-PDFOrderFromEuropilz", "formulare_europilz.pdf");
			fileNames.Add("DE-PDFDataSheed", "Datenblatt-D-F.pdf");

			fileNames.Add("DE-ExcelOrderFromSOLRITO", "formulare_solrito.xls");
			fileNames.Add("DE-ExcelOrderFromShearRail", "formulare_riss_duebel.xls");
			fileNames.Add("DE-ExcelOrderFromEuropilz", "formulare_europilz.xls");
			fileNames.Add("DE-ExcelDataSheed", "Datenblatt-D-2011.xls");

			fileNames.Add("IT-PDFOrderFromSOLRITO", "formulario_solrito.pdf");
			fileNames.Add("IT-PDFOrderFromShearRail", "formulario_ancoraggi_riss.pdf");
			fileNames.Add("IT-PDFOrderFromEuropilz", "formulario_eurofungo.pdf");
			fileNames.Add("IT-PDFDataSheed", "Lista dati-I-F.pdf");

			fileNames.Add("IT-ExcelOrderFromSOLRITO", "formulario_solrito.xls");
			fileNames.Add("IT-ExcelOrderFromShearRail", "formulario_ancoraggi_riss.xls");
			fileNames.Add("IT-ExcelOrderFromEuropilz", "formulario_eurofungo.xls");
			fileNames.Add("IT-ExcelDataSheed", "Datenblatt-I-2011.xls");

			fileNames.Add("FR-PDFOrderFromSOLRITO", "formulario_solrito.pdf");
			fileNames.Add("FR-PDFOrderFromShearRail", "formulario_ancoraggi_riss.pdf");
			fileNames.Add("FR-PDFOrderFromEuropilz", "formulario_eurofungo.pdf");
			fileNames.Add("FR-PDFDataSheed", "Datenblatt-D-F.pdf");

			fileNames.Add("FR-ExcelOrderFromSOLRITO", "formulario_solrito.xls");
			fileNames.Add("FR-ExcelOrderFromShearRail", "formulario_ancoraggi_riss.xls");
			fileNames.Add("FR-ExcelOrderFromEuropilz", "formulario_eurofungo.xls");
			fileNames.Add("FR-ExcelDataSheed", "Datenblatt-F-2011.xls");
		}

		/// <summary>
		/// Always true, so bound controls stay enabled; CanExecuteChanged only forwards to
		/// CommandManager.RequerySuggested.
		/// </summary>
		public bool CanExecute(object parameter)
		{
			return true;
		}

		public event EventHandler CanExecuteChanged
		{
			add { CommandManager.RequerySuggested += value; }
			remove { CommandManager.RequerySuggested -= value; }
		}

		public void Execute(object parameter)
		{
			FileInfo executableFileInfo = new FileInfo(Application.ExecutablePath);
			string filePath = Path.Combine(executableFileInfo.DirectoryName, "Forms");
			CultureInfo ci = Thread.CurrentThread.CurrentUICulture;

			try
			{
				// Example: a UI culture of fr-CH gives FR, and parameter PDFDataSheed then gives
				// key FR-PDFDataSheed, so Forms\Datenblatt-D-F.pdf opens; an en-US culture falls
				// back to the DE entries.
				string c  = ci.TwoLetterISOLanguageName.ToUpper();
				if (c == "DE" || c == "FR" || c == "IT")
				{
					filePath = Path.Combine(filePath, fileNames[string.Format("{0}-{1}", ci.TwoLetterISOLanguageName.ToUpper(), parameter.ToString())]);
				}
				else
				{
					filePath = Path.Combine(filePath, fileNames[string.Format("{0}-{1}", "DE", parameter.ToString())]);
				}
				// Started through the shell, so the file opens in whatever program is associated
				// with .pdf or .xls files.
				System.Diagnostics.Process.Start(filePath);
			}
			catch (Exception ex)
			{
				// An unknown parameter name shows up here as a missing-key error, a null parameter
				// as a null reference, and a missing file as a start failure. Each is reported by
				// its message, and the command then returns normally.
				MessageBox.Show(ex.Message, Resources.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}
	}
}
