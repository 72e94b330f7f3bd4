/*
 * Turns focus changes on a UI element into command calls. When the element, or any element inside
 * it, gains or loses keyboard focus, the behavior reads the bound provider and runs its got-focus
 * or lost-focus command with the bound parameter. Handlers are added in OnAttached and removed in
 * OnDetaching, so commands fire only while the behavior is attached.
 */
using System.Windows;
using System.Windows.Interactivity;

using SOLRITO.Contracts;

namespace SOLRITO.Windows.Behaviors
{
	public class FocusBehavior : Behavior<UIElement>
	{
		/// <summary>
		/// Registered as a dependency property so the provider can come from data binding; while it
		/// is unset it is null, and both focus handlers then do nothing.
		/// </summary>
		public static readonly DependencyProperty CommandProviderProperty = DependencyProperty
			.Register( "CommandProvider", typeof (IFocusableCommandProvider), typeof (FocusBehavior));

		public static readonly DependencyProperty CommandParameterProperty = DependencyProperty
			.Register( "CommandParameter", typeof (object), typeof (FocusBehavior));

		public FocusBehavior()
		{
		}

		public IFocusableCommandProvider CommandProvider
		{
			get { return (IFocusableCommandProvider) GetValue( CommandProviderProperty); }
			set { SetValue( CommandProviderProperty, value); }
		}

		public object CommandParameter
		{
			get { return GetValue( CommandParameterProperty); }
			set { SetValue( CommandParameterProperty, value); }
		}

		/// <summary>
		/// Gets or sets the flag that indicates if the routed event args should be flagged with handled after invoking the command.
		/// </summary>
		public bool SetRoutedEventArgsHandled
		{
			get; set;
		}

		protected override void OnAttached()
		{
			// Passing true makes the handler run even when an earlier handler has already marked
			// the event handled, so the command still fires if a child control swallows the focus
			// event.
			AssociatedObject.AddHandler( UIElement.GotFocusEvent, new RoutedEventHandler( this.OnGotFocus), true);
			AssociatedObject.AddHandler( UIElement.LostFocusEvent, new RoutedEventHandler( this.OnLostFocus), true);

			base.OnAttached();
		}

		protected override void OnDetaching()
		{
			// A new delegate with the same target and method compares equal to the one added in
			// OnAttached, so this removes that registration.
			AssociatedObject.RemoveHandler( UIElement.GotFocusEvent, new RoutedEventHandler( this.OnGotFocus));
			AssociatedObject.RemoveHandler( UIElement.LostFocusEvent, new RoutedEventHandler( this.OnLostFocus));

			base.OnDetaching();
		}

		private void OnGotFocus( object sender, RoutedEventArgs args)
		{
			IFocusableCommandProvider commandProvider = this.CommandProvider;
			if (commandProvider != null)
			{
				// The command runs only if CanExecute accepts the parameter, and the event is
				// marked handled only after it ran and only when SetRoutedEventArgsHandled is
				// true.
				if( commandProvider.GotFocusCommand.CanExecute( this.CommandParameter))
				{
					commandProvider.GotFocusCommand.Execute( this.CommandParameter);

					if( this.SetRoutedEventArgsHandled)
					{
						args.Handled = true;
					}
				}
			}
		}

		private void OnLostFocus( object sender, RoutedEventArgs args)
		{
			IFocusableCommandProvider commandProvider = this.CommandProvider;

			if (commandProvider != null)
			{
				if (commandProvider.LostFocusCommand.CanExecute( this.CommandParameter))
				{
					commandProvider.LostFocusCommand.Execute( this.CommandParameter);

					if (this.SetRoutedEventArgsHandled)
					{
						args.Handled = true;
					}
				}
			}
		}
	}
}
