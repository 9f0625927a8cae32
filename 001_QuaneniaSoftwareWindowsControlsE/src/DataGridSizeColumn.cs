using System;
using System.Diagnostics.CodeAnalysis;
using QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid.Primitives;
using System.Windows;

namespace QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid {

	/// <summary>
	/// Represents a column in a <see cref="DataGrid"/> that is bound to a Windows Presentation Framework <see cref="Size"/>.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1501:AvoidExcessiveInheritance")]
	public class DataGridSizeColumn : DataGridDoubleEditBoxColumnBase<Size?> {

		/// <summary>
		/// Identifies the <see cref="EditableParts"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty EditablePartsProperty = SizeEditBox.EditablePartsProperty.AddOwner(typeof(DataGridSizeColumn), new FrameworkPropertyMetadata(SizeEditableParts.WidthHeightProportion, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Applies values that use the platform-standard for all elements.
		/// </summary>
		/// <param name="targetElement">The element that needs to have its standard values applied.</param>
		protected override void ApplyStandardValues(FrameworkElement targetElement) {
			if (targetElement is SizeEditBox) ApplyValue(EditablePartsProperty, targetElement, SizeEditBox.EditablePartsProperty);
			base.ApplyStandardValues(targetElement);
		}

		/// <summary>
		/// Gets or sets whether the width or height of the size is editable.
		/// This is a dependency property.
		/// </summary>
		/// <value>A <see cref="SizeEditableParts"/> specifying the editable parts of the size.</value>
		/// <seealso cref="SizeEditableParts"/>
		public SizeEditableParts EditableParts {
			get { return (SizeEditableParts)GetValue(EditablePartsProperty); }
			set { SetValue(EditablePartsProperty, value); }
		}

		/// <summary>
		/// Returns the type used to generate a column's edit element.
		/// </summary>
		/// <returns>The type of edit box.</returns>
		protected override Type? GetEditBoxType() {
			return typeof(SizeEditBox);
		}
	}
}
