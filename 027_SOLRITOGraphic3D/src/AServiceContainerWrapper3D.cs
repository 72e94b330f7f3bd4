/*
 * Adds a read-only ServiceContainer dependency property holding an IApplicationService to the 3D
 * base class. Only subclasses and code in the same assembly can assign it, and changes are
 * reported through the shared OnPropertyChanged callback.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Media.Media3D;
using System.Windows.Controls;
using SOLRITO.Contracts;

namespace SOLRITO.Graphic3D
{
	/// <summary>
	/// Wrappt den ServiceContainer in einer 3D-Repräsentation.
	/// </summary>
	internal abstract class AServiceContainerWrapper3D<DataContextType> : AGraphic3DBase<DataContextType> where DataContextType : INotifyPropertyChanged
	{
		/// <summary>
		/// Default-Konstruktor.
		/// </summary>
		public AServiceContainerWrapper3D()
		{

		}

		#region ServiceContainer DependencyPropertyKey

		/// <summary>
		/// Registered with a null default, so ServiceContainer reads null until it is assigned.
		/// </summary>
		protected static readonly DependencyPropertyKey ServiceContainerKey = AHDBObject.RegisterReadOnly<IApplicationService, AServiceContainerWrapper3D<DataContextType>>(nameof(ServiceContainer), null, OnPropertyChanged);

		#endregion

		#region ServiceContainer DependencyProperty

		public static readonly DependencyProperty ServiceContainerProperty = ServiceContainerKey.DependencyProperty;

		public IApplicationService ServiceContainer
		{
			get { return GetValue<IApplicationService>(this, ServiceContainerProperty); }
			protected internal set { SetValue(this, ServiceContainerKey, value); }
		}

		#endregion
	}
}
