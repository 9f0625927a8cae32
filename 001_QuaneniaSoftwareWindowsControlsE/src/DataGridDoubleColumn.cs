using System;
using System.Diagnostics.CodeAnalysis;
using QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid {

	/// <summary>
	/// Represents a column in a <see cref="DataGrid"/> that is bound to a numeric <see cref="Double"/> value.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1501:AvoidExcessiveInheritance")]
	public class DataGridDoubleColumn : DataGridDoubleEditBoxColumnBase<double?> {

		/// <summary>
		/// Returns the type used to generate a column's edit element.
		/// </summary>
		/// <returns>The type of edit box.</returns>
		protected override Type? GetEditBoxType() {
			return typeof(DoubleEditBox);
		}
	}
}
