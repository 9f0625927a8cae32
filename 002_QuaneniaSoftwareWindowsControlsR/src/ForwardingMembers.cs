// Members that the ribbon's classes call on each other and a value type they name; each member hands
// on to the one that does the work.
using System.Windows;

namespace QuaneniaSoftware.Windows {

	/// <summary>The source of a dependency property value, as <see cref="DependencyPropertyHelper.GetValueSource"/> reports it.</summary>
	internal struct DependencyPropertyValueSource {
		private DependencyPropertyValueSource(ValueSource source) {
			this.BaseValueSource = source.BaseValueSource;
		}

		public BaseValueSource BaseValueSource { get; private set; }

		public static implicit operator DependencyPropertyValueSource(ValueSource source) {
			return new DependencyPropertyValueSource(source);
		}
	}
}

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {
	public partial class ScrollableHorizontalSelector {
		internal void ScrollToOffset(double offset) {
			this.ScrollToContent(offset);
		}

		internal void UpdateScrollState(double constraintWidth) {
			this.UpdateScrollButtonStates(constraintWidth);
		}
	}
}

namespace QuaneniaSoftware.Windows.Controls.Ribbon.UI {
	public static partial class CloneService {
		/// <summary>Creates a clone of a control.</summary>
		public static UIElement CreateClone(UIElement source) {
			return (UIElement)CreateClone((DependencyObject)source);
		}
	}
}
