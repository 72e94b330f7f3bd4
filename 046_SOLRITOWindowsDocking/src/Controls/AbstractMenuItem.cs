/*
 * Abstract base for menu items holding a header and a click command, whose protected setters raise
 * PropertyChanged only when the stored value actually changes.
 */
using System;
using System.ComponentModel;
using SellaVia.Common;

namespace SOLRITO.Windows.Docking.Controls
{
	public abstract class AbstractMenuItem : IMenuItem, INotifyPropertyChanged
	{
		public event PropertyChangedEventHandler PropertyChanged;
		public AbstractMenuItem()
		{
		}
		public String Header
		{
			get { return m_header; }
			protected set {
				if ( !Object.Equals(m_header,value) ) {
					m_header = value;
					firePropertyChanged(m_headerArgs);
				}
			}
		}
		public ICommand ClickCommand {
			get { return m_clickCommand; }
			protected set {
				// Compared by reference, so assigning an equal but distinct command instance still
				// notifies.
				if ( !Object.ReferenceEquals(m_clickCommand,value) ) {
					m_clickCommand = value;
					firePropertyChanged(m_clickCommandArgs);
				}
			}
		}
		protected void firePropertyChanged(PropertyChangedEventArgs args)
		{
			// Copying to a local keeps a concurrent unsubscribe from nulling the handler between
			// check and call.
			PropertyChangedEventHandler handler = PropertyChanged;
			if ( handler != null )
				handler(this,args);
		}
		protected static readonly PropertyChangedEventArgs m_headerArgs = new PropertyChangedEventArgs("Header");
		protected static readonly PropertyChangedEventArgs m_clickCommandArgs = new PropertyChangedEventArgs("ClickCommand");
		private String m_header;
		private ICommand m_clickCommand;
	}
}
