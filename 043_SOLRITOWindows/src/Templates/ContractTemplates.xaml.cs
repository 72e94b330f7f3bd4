using System.Windows;
using System.Windows.Controls;

namespace SOLRITO.Windows.Templates
{
	/// <summary>
	/// Interaction logic for ContractTemplates.xaml
	/// </summary>
	public partial class ContractTemplates : ResourceDictionary
	{
		/// <summary>
		/// Loads the resources declared in ContractTemplates.xaml.
		/// </summary>
		public ContractTemplates()
		{
			InitializeComponent();
		}
	}
}
