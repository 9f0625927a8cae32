using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.UI {
	/// <summary>
	/// Modifies a <see cref="Color" /> by a specified amount.
	/// </summary>
	[ValueConversion(typeof(Color), typeof(Color))]
	public class ModifyColorConverter : IValueConverter {

		/// <summary>
		/// Converts a value in the source type to a value in the target type.
		/// </summary>
		/// <param name="value">The value produced by the binding source.</param>
		/// <param name="targetType">The type of the binding target property.</param>
		/// <param name="parameter">The converter parameter to use.</param>
		/// <param name="culture">The culture to use in the converter.</param>
		/// <returns>A converted value.</returns>
		public object Convert(object value, Type targetType, object parameter, CultureInfo culture) {
			Color color = (Color)value;

			if (parameter != null) {
				byte alpha;
				if (byte.TryParse(parameter.ToString(), out alpha))
					return Color.FromArgb(alpha, color.R, color.G, color.B);
			}

			return color;
		}
		
		/// <summary>
		/// Converts a value in the target type to a value in the source type.
		/// </summary>
		/// <param name="value">The value that is produced by the binding target.</param>
		/// <param name="targetType">The type of the binding source property.</param>
		/// <param name="parameter">The converter parameter to use.</param>
		/// <param name="culture">The culture to use in the converter.</param>
		/// <returns>A converted value.</returns>
		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) {
			return DependencyProperty.UnsetValue;
		}

	}
}
