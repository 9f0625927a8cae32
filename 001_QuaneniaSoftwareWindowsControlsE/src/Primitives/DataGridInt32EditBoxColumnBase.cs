using System.Diagnostics.CodeAnalysis;
using System.Windows;
using QuaneniaSoftware.Windows.Controls.Editors.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid.Primitives {

	/// <summary>
	/// Serves as the base class for all <b>Int32</b> edit box columns for <strong>DataGrid</strong> controls.
	/// </summary>
	/// <typeparam name="T">
	/// The type of value that will be edited by the column.
	/// </typeparam>
	public abstract class DataGridInt32EditBoxColumnBase<T> : DataGridRangeTypeSpecificEditBoxColumnBase<T> {

		/// <summary>
		/// Identifies the <see cref="Format"/> dependency property.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes")]
		public static readonly DependencyProperty FormatProperty = Int32EditBoxBase<T>.FormatProperty.AddOwner(typeof(DataGridInt32EditBoxColumnBase<T>), new FrameworkPropertyMetadata(__defaultFormat, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Identifies the <see cref="StepValue"/> dependency property.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes")]
		public static readonly DependencyProperty StepValueProperty = Int32EditBoxBase<T>.StepValueProperty.AddOwner(typeof(DataGridInt32EditBoxColumnBase<T>), new FrameworkPropertyMetadata(1, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Applies values that use the platform-standard for all elements.
		/// </summary>
		/// <param name="targetElement">The element that needs to have its standard values applied.</param>
		protected override void ApplyStandardValues(FrameworkElement targetElement) {
			if (targetElement is Int32EditBoxBase<T>) {
				ApplyValue(FormatProperty, targetElement, Int32EditBoxBase<T>.FormatProperty);
				ApplyValue(StepValueProperty, targetElement, Int32EditBoxBase<T>.StepValueProperty);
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
		/// Gets or sets the amount to increment/decrement the <see cref="P:PartValueControl.Value" /> property when incremented using the spinner buttons or mouse wheel.
		/// This is a dependency property.
		/// </summary>
		/// <value>
		/// The amount to increment/decrement the current value when incremented/decremented using the spinner buttons or mouse wheel.
		/// </value>
		/// <returns>
		/// The amount to increment/decrement the current value when incremented/decremented using the spinner buttons or mouse wheel.
		/// </returns>
		public int StepValue {
			get { return (int)GetValue(StepValueProperty); }
			set { SetValue(StepValueProperty, value); }
		}
	}
}
