using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using QuaneniaSoftware.Windows.Controls.Editors.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid.Primitives {

	/// <summary>
	/// Serves as the base class for all double edit box columns for <strong>DataGrid</strong> controls.
	/// </summary>
	/// <typeparam name="T">
	/// The type of value that will be edited by the column.
	/// </typeparam>
	public abstract class DataGridDoubleEditBoxColumnBase<T> : DataGridRangeTypeSpecificEditBoxColumnBase<T> {

		/// <summary>
		/// Identifies the <see cref="Format"/> dependency property.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes")]
		public static readonly DependencyProperty FormatProperty = DoubleEditBoxBase<T>.FormatProperty.AddOwner(typeof(DataGridDoubleEditBoxColumnBase<T>), new FrameworkPropertyMetadata(__defaultFormat, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Identifies the <see cref="StepValue"/> dependency property.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes")]
		public static readonly DependencyProperty StepValueProperty = DoubleEditBoxBase<T>.StepValueProperty.AddOwner(typeof(DataGridDoubleEditBoxColumnBase<T>), new FrameworkPropertyMetadata(Double.NaN, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Applies values that use the platform-standard for all elements.
		/// </summary>
		/// <param name="targetElement">The element that needs to have its standard values applied.</param>
		protected override void ApplyStandardValues(FrameworkElement targetElement) {
			if (targetElement is DoubleEditBoxBase<T>) {
				ApplyValue(FormatProperty, targetElement, DoubleEditBoxBase<T>.FormatProperty);
				ApplyValue(StepValueProperty, targetElement, DoubleEditBoxBase<T>.StepValueProperty);
			}
			base.ApplyStandardValues(targetElement);
		}

		/// <summary>
		/// Gets or sets the formatting string used to convert the <see cref="P:PartValueControl.Value" /> property to a string displayed in this part.
		/// This is a dependency property.
		/// </summary>
		/// <value>
		/// The formatting string, or null or <see cref="F:System.String.Empty" /> to use the default automatic formatting based on the type of the value specified by the <see cref="P:PartValueControl.ValueType" /> property.
		/// </value>
		/// <returns>
		/// The formatting string, or null or <see cref="F:System.String.Empty" /> to use the default automatic formatting based on the type of the value specified by the <see cref="P:PartValueControl.ValueType" /> property.
		/// </returns>
		public string? Format {
			get { return (string?)GetValue(FormatProperty); }
			set { SetValue(FormatProperty, value); }
		}

		/// <summary>
		/// Gets or sets the increment used when the spinner or mouse wheel change a part.
		/// This is a dependency property.
		/// </summary>
		/// <value>The step value used to increment/decrement the current values.</value>
		public double StepValue {
			get { return (double)GetValue(StepValueProperty); }
			set { SetValue(StepValueProperty, value); }
		}
	}
}
