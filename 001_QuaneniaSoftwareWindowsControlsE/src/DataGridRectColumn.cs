using System;
using System.Diagnostics.CodeAnalysis;
using QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid.Primitives;
using System.Windows;

namespace QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid {

	/// <summary>
	/// Represents a column in a <see cref="DataGrid"/> that is bound to a Windows Presentation Framework <see cref="Rect"/>.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1501:AvoidExcessiveInheritance")]
	public class DataGridRectColumn : DataGridDoubleEditBoxColumnBase<Rect?> {

		/// <summary>
		/// Identifies the <see cref="EditableParts"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty EditablePartsProperty = RectEditBox.EditablePartsProperty.AddOwner(typeof(DataGridRectColumn), new FrameworkPropertyMetadata(RectEditableParts.All, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Applies values that use the platform-standard for all elements.
		/// </summary>
		/// <param name="targetElement">The element that needs to have its standard values applied.</param>
		protected override void ApplyStandardValues(FrameworkElement targetElement) {
			if (targetElement is RectEditBox) ApplyValue(EditablePartsProperty, targetElement, RectEditBox.EditablePartsProperty);
			base.ApplyStandardValues(targetElement);
		}

		/// <summary>
		/// Gets or sets whether the x, y, width, or height component of the rect is editable.
		/// This is a dependency property.
		/// </summary>
		/// <value>A <see cref="RectEditableParts"/> specifying the editable parts of the rect.</value>
		/// <seealso cref="RectEditableParts"/>
		public RectEditableParts EditableParts {
			get { return (RectEditableParts)GetValue(EditablePartsProperty); }
			set { SetValue(EditablePartsProperty, value); }
		}

		/// <summary>
		/// Returns the type used to generate a column's edit element.
		/// </summary>
		/// <returns>The type of edit box.</returns>
		protected override Type? GetEditBoxType() {
			return typeof(RectEditBox);
		}
	}
}
