/*
 * Hosts the additional parameters view, with a new AdditionalParametersViewModel set before
 * InitializeComponent so XAML bindings resolve against it as they load.
 */
using System.Windows;
using System.Windows.Controls;
using SOLRITO.ViewModel;

namespace SOLRITO.Windows.Pages.AdditionalParameters
{
	/// <summary>
	/// Interaction logic for AdditionalParametersControl.xaml
	/// </summary>
	public partial class AdditionalParametersControl : UserControl
	{
		public AdditionalParametersControl()
		{
			this.DataContext = new AdditionalParametersViewModel();
			this.InitializeComponent();
		}
	}
}
