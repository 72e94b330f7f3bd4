/*
 * Keeps a list of child 3D objects in step with a collection of values, and adds those children to
 * the scene container. Replacing Values moves its CollectionChanged subscription to the new
 * collection and rebuilds Objects3D, creating one child per value through CreateObject3D. Every
 * Add or Remove in Objects3D is mirrored in the base container, and removed children are disposed.
 * Changes to Viewport, EventSource and Transparency are copied onto each child that exists at that
 * moment.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Windows;
using System.Windows.Media.Media3D;
using System.Windows.Controls;
using SOLRITO.Contracts;

namespace SOLRITO.Graphic3D
{
	/// <summary>
	/// TValue-style type parameters: ValueType is the source item, and Object3DType is the 3D child
	/// built from it.
	/// </summary>
	internal abstract class AGraphic3DList<DataContextType, ValueType, Object3DType> : AServiceContainerWrapper3D<DataContextType> where DataContextType : INotifyPropertyChanged where Object3DType : AGraphic3DBase
	{
		#region Objects3D DependencyPropertyKey

		protected static readonly DependencyPropertyKey Objects3DKey = AHDBObject.RegisterReadOnly<ObservableCollection<Object3DType>, AGraphic3DList<DataContextType, ValueType, Object3DType>>("Objects3D", null, OnPropertyChanged);

		#endregion

		#region Objects3D DependencyProperty

		public static readonly DependencyProperty Objects3DProperty = Objects3DKey.DependencyProperty;

		public ObservableCollection<Object3DType> Objects3D
		{
			get { return GetValue<ObservableCollection<Object3DType>>(this, Objects3DProperty); }
			protected set { SetValue(this, Objects3DKey, value); }
		}

		#endregion

		#region Values DependencyPropertyKey

		protected static readonly DependencyPropertyKey ValuesKey = AHDBObject.RegisterReadOnly<ObservableCollection<ValueType>, AGraphic3DList<DataContextType, ValueType, Object3DType>>("Values", null, OnPropertyChanged);

		#endregion

		#region Values DependencyProperty

		public static readonly DependencyProperty ValuesProperty = ValuesKey.DependencyProperty;


		public ObservableCollection<ValueType> Values
		{
			get { return GetValue<ObservableCollection<ValueType>>(this, ValuesProperty); }
			protected set { SetValue(this, ValuesKey, value); }
		}

		#endregion

		#region Constructor

		/// <summary>
		/// Initialisiert eine neue Instanz der <see cref="AGraphic3DList{DataContextType, ValueType, Object3DType}"/> Klasse.
		/// </summary>
		public AGraphic3DList()
		{
			// Assigning through the property runs the Objects3DProperty branch of
			// OnPropertyChanged, which subscribes OnObjects3DChanged to this collection. Later Add
			// and Remove calls on it therefore reach the scene.
			Objects3D = new ObservableCollection<Object3DType>();
		}

		#endregion

		#region Methods

		#region OnPropertyChanged

		/// <summary>
		/// Tritt auf, wenn sich der Wert einer <see cref="P:System.Windows.DependencyObject.DependencyProperty"/> geändert hat.
		/// </summary>
		/// <param name="args">Daten zur Abhängigkeitseigenschaft, die diesen Ereignisaufruf generiert haben.</param>
		protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
		{
			// These settings are copied onto each current child. Children added after the change
			// do not receive them from this code.
			if (args.Property == ViewportProperty)
			{
				Viewport3D viewport = (Viewport3D)args.NewValue;
				var bars = Objects3D;
				if (bars != null)
				{
					foreach (var bar in bars)
					{
						bar.Viewport = viewport;
					}
				}
			}
			else if (args.Property == EventSourceProperty)
			{
				FrameworkElement eventSource = (FrameworkElement)args.NewValue;
				var bars = Objects3D;
				if (bars != null)
				{
					foreach (var bar in bars)
					{
						bar.EventSource = eventSource;
					}
				}
			}
			else if (args.Property == TransparencyProperty)
			{
				// Unlike the two branches above, this one has no null check; it relies on
				// Objects3D holding the collection set in the constructor.
				foreach (Object3DType bar in Objects3D)
				{
					bar.Transparency = (double)args.NewValue;
				}
			}
			else if (args.Property == Objects3DProperty)
			{
				ObservableCollection<Object3DType> oldList = (ObservableCollection<Object3DType>)args.OldValue;
				// The old children are taken out of the container, and disposed if they implement
				// IDisposable, before the old collection is unsubscribed.
				if (args.OldValue != null)
				{
					foreach (Object3DType bar in oldList)
					{
						Remove(bar);
					}
					oldList.CollectionChanged -= OnObjects3DChanged;
				}

				ObservableCollection<Object3DType> newBars = (ObservableCollection<Object3DType>)args.NewValue;
				if (args.NewValue != null)
				{
					foreach (Object3DType bar in newBars)
					{
						Add(bar);
					}
					newBars.CollectionChanged += OnObjects3DChanged;
				}
			}
			else if (args.Property == ValuesProperty)
			{
				ObservableCollection<ValueType> values = (ObservableCollection<ValueType>)args.OldValue;
				if (args.OldValue != null)
				{
					values.CollectionChanged -= OnValuesChanged;
				}

				values = (ObservableCollection<ValueType>)args.NewValue;
				if (args.NewValue != null)
				{
					values.CollectionChanged += OnValuesChanged;
				}

				// Runs even when the new Values is null, so the list is then just cleared.
				CreateObjects3D(values);
			}
		}

		#endregion

		protected virtual void OnObjects3DChanged(object sender, NotifyCollectionChangedEventArgs e)
		{
			// Only Add and Remove are mirrored. Replace, Move and Reset are ignored, so a Reset
			// raised by ObservableCollection.Clear would leave children in the container.
			switch (e.Action)
			{
				case NotifyCollectionChangedAction.Add:
					if (e.NewItems != null)
					{
						foreach (Object3DType item in e.NewItems)
						{
							Add(item);
						}
					}
					break;

				case NotifyCollectionChangedAction.Remove:
					if (e.OldItems != null)
					{
						foreach (Object3DType item in e.OldItems)
						{
							Remove(item);
						}
					}
					break;
			}
		}

		/// <summary>
		/// The base handler ignores item-level changes to Values; only assigning a new Values
		/// collection rebuilds the children.
		/// </summary>
		protected virtual void OnValuesChanged(object sender, NotifyCollectionChangedEventArgs e)
		{

		}

		protected abstract Object3DType CreateObject3D(ValueType value);

		protected virtual void Add(Object3DType obj)
		{
			if (obj != null)
			{
				// The explicit cast selects the base container's ModelVisual3D overload of Add.
				base.Add((ModelVisual3D)obj);
			}
		}

		protected virtual void Remove(Object3DType obj)
		{
			if (obj != null)
			{
				// A removed child is disposed when it supports IDisposable, so it must not be
				// added again afterwards.
				base.Remove((ModelVisual3D)obj);
				if (obj is IDisposable)
				{
					((IDisposable)obj).Dispose();
				}
			}
		}

		protected virtual void Clear()
		{
			ObservableCollection<Object3DType> bars = Objects3D;
			// Items are removed one at a time so that each removal raises a Remove notification,
			// which OnObjects3DChanged handles. A single Clear would raise Reset, which it
			// ignores.
			while (bars.Count > 0)
			{
				bars.RemoveAt(0);
			}
		}

		protected virtual void CreateObjects3D(ObservableCollection<ValueType> newValues)
		{
			Clear();
			if (newValues != null)
			{
				ObservableCollection<Object3DType> objects3D = Objects3D;
				foreach (ValueType value in newValues)
				{
					// A null result is skipped, so the children need not line up with the values
					// by index. For example, three values where the second yields null produce two
					// children.
					Object3DType bar = CreateObject3D(value);
					if (bar != null)
					{
						objects3D.Add(bar);
					}
				}
			}
		}

		#endregion
	}
}
