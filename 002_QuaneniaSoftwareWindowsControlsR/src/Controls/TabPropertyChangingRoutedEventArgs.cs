using System.Windows;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {
	/// <summary>
	/// Provides data for an event that is raised when a <see cref="Tab"/> value is changing.
	/// </summary>
	public class TabPropertyChangingRoutedEventArgs : QuaneniaSoftware.Windows.PropertyChangingRoutedEventArgs<Tab> {

		/// <summary>
		/// Initializes a new instance of the TabPropertyChangingRoutedEventArgs class.
		/// </summary>
		/// <param name="oldValue">The old value associated with an event.</param>
		/// <param name="newValue">The new value associated with an event.</param>
		public TabPropertyChangingRoutedEventArgs(Tab oldValue, Tab newValue)
			: base(oldValue, newValue) {
		}

		/// <summary>
		/// Initializes a new instance of the TabPropertyChangingRoutedEventArgs class.
		/// </summary>
		/// <param name="routedEvent">The event being handled.</param>
		/// <param name="oldValue">The old value associated with an event.</param>
		/// <param name="newValue">The new value associated with an event.</param>
		public TabPropertyChangingRoutedEventArgs(RoutedEvent routedEvent, Tab oldValue, Tab newValue)
			: base(routedEvent, oldValue, newValue) {
		}
	}
}
