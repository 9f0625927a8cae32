using System;
using System.Diagnostics.CodeAnalysis;
using QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid.Primitives;
using System.Windows;

namespace QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid {

	/// <summary>
	/// Represents a column in a <see cref="DataGrid"/> that is bound to a Windows Presentation Framework <see cref="Point"/>.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1501:AvoidExcessiveInheritance")]
	public class DataGridPointColumn : DataGridDoubleEditBoxColumnBase<Point?> {

		/// <summary>
		/// Identifies the <see cref="EditableParts"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty EditablePartsProperty = PointEditBox.EditablePartsProperty.AddOwner(typeof(DataGridPointColumn), new FrameworkPropertyMetadata(PointEditableParts.XY, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Applies values that use the platform-standard for all elements.
		/// </summary>
		/// <param name="targetElement">The element that needs to have its standard values applied.</param>
		protected override void ApplyStandardValues(FrameworkElement targetElement) {
			if (targetElement is PointEditBox) ApplyValue(EditablePartsProperty, targetElement, PointEditBox.EditablePartsProperty);
			base.ApplyStandardValues(targetElement);
		}

		/// <summary>
		/// Gets or sets whether the x or y coordinate of the point is editable.
		/// This is a dependency property.
		/// </summary>
		/// <value>A <see cref="PointEditableParts"/> specifying the editable parts of the point.</value>
		/// <seealso cref="PointEditableParts"/>
		public PointEditableParts EditableParts {
			get { return (PointEditableParts)GetValue(EditablePartsProperty); }
			set { SetValue(EditablePartsProperty, value); }
		}

		/// <summary>
		/// Returns the type used to generate a column's edit element.
		/// </summary>
		/// <returns>The type of edit box.</returns>
		protected override Type? GetEditBoxType() {
			return typeof(PointEditBox);
		}
	}
}
