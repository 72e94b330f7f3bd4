/*
 * Ties the visual to a data context that raises PropertyChanged. The subscription follows each
 * replacement of the context and is dropped on disposal.
 */
using SOLRITO.Contracts;
using System;
using System.ComponentModel;
using System.Windows;

namespace SOLRITO.Graphic3D
{
	internal abstract class AGraphic3DBase<DataContextType> : AGraphic3DBase, IDisposable where DataContextType : INotifyPropertyChanged
	{
		/// <summary>
		/// DataContext changes reach the subclass's OnPropertyChanged(args). The subclass must call
		/// changeDataContextEvent there, or the PropertyChanged subscription is not moved.
		/// </summary>
		public static readonly DependencyProperty DataContextProperty = DependencyProperty.Register(nameof(DataContext), typeof(DataContextType), typeof(AGraphic3DBase<DataContextType>), new PropertyMetadata(null, OnPropertyChanged));

		public AGraphic3DBase() : base() { }

		public DataContextType DataContext { [System.Diagnostics.DebuggerStepThrough] get => GetValue<DataContextType>(this, DataContextProperty); [System.Diagnostics.DebuggerStepThrough] set => SetValue(this, DataContextProperty, value); }

		/// <summary>
		/// Unsubscribes from the current context first, then runs the subclass cleanup, then forces
		/// a collection.
		/// </summary>
		void IDisposable.Dispose()
		{
			if (null != DataContext)
				DataContext.PropertyChanged -= OnPropertyChanged;

			Dispose();
			GC.Collect();
			GC.SuppressFinalize(this);
		}

		protected abstract void Dispose();

		/// <summary>
		/// Returns true only for a DataContext change, after moving the handler from the old
		/// context to the new one. Null old or new values are skipped.
		/// </summary>
		protected bool changeDataContextEvent(DependencyPropertyChangedEventArgs args)
		{
			if (args.Property == DataContextProperty)
			{
				if (null != args.OldValue)
					((DataContextType)args.OldValue).PropertyChanged -= OnPropertyChanged;

				if (null != args.NewValue)
					((DataContextType)args.NewValue).PropertyChanged += OnPropertyChanged;

				return true;
			}

			return false;
		}

		protected abstract void OnPropertyChanged(object sender, PropertyChangedEventArgs args);
	}
}
