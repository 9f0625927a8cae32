using System;
using System.Windows;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid.Primitives;
using System.Diagnostics.CodeAnalysis;

namespace QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid {

	/// <summary>
	/// Represents a column in a <see cref="DataGrid"/> that is bound to a Windows Presentation Framework <see cref="Color"/>.
	/// </summary>
	public class DataGridColorColumn : DataGridTypeSpecificEditBoxColumnBase<Color?> {

		/// <summary>
		/// Identifies the <see cref="ColorPreviewVisibility"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ColorPreviewVisibilityProperty = ColorEditBox.ColorPreviewVisibilityProperty.AddOwner(typeof(DataGridColorColumn), new FrameworkPropertyMetadata(Visibility.Visible, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Identifies the <see cref="IsAlphaComponentVisible"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsAlphaComponentVisibleProperty = ColorEditBox.IsAlphaComponentVisibleProperty.AddOwner(typeof(DataGridColorColumn), new FrameworkPropertyMetadata(true, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Initializes static members of the <see cref="DataGridColorColumn" /> class.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static DataGridColorColumn() {
			DataGridPartEditBoxColumnBase.DropDownButtonVisibilityProperty.OverrideMetadata(typeof(DataGridColorColumn), new FrameworkPropertyMetadata(Visibility.Visible, DataGridPartEditBoxColumnBase.DropDownButtonVisibilityProperty.DefaultMetadata.PropertyChangedCallback));
		}

		/// <summary>
		/// Applies values that use the platform-standard for all elements.
		/// </summary>
		/// <param name="targetElement">The element that needs to have its standard values applied.</param>
		protected override void ApplyStandardValues(FrameworkElement targetElement) {
			if (targetElement is ColorEditBox) {
				ApplyValue(ColorPreviewVisibilityProperty, targetElement, ColorEditBox.ColorPreviewVisibilityProperty);
				ApplyValue(IsAlphaComponentVisibleProperty, targetElement, ColorEditBox.IsAlphaComponentVisibleProperty);
			}
			base.ApplyStandardValues(targetElement);
		}

		/// <summary>
		/// Gets or sets whether <strong>ColorEditBox</strong> part's color preview is visible.
		/// </summary>
		/// <returns>An object that specifies whether color preview visible.</returns>
		/// <seealso cref="F:DropDownButtonVisibilityProperty"/>
		public Visibility ColorPreviewVisibility {
			get { return (Visibility)GetValue(ColorPreviewVisibilityProperty); }
			set { SetValue(ColorPreviewVisibilityProperty, value); }
		}

		/// <summary>
		/// Returns the type used to generate a column's edit element.
		/// </summary>
		/// <returns>The type of edit box.</returns>
		protected override Type? GetEditBoxType() {
			return typeof(ColorEditBox);
		}

		/// <summary>
		/// Gets or sets whether <strong>ColorEditBox</strong> part's alpha component is visible.
		/// </summary>
		/// <returns>An object that specifies whether alpha component is visible.</returns>
		public bool IsAlphaComponentVisible {
			get { return (bool)GetValue(IsAlphaComponentVisibleProperty); }
			set { SetValue(IsAlphaComponentVisibleProperty, value); }
		}
	}
}
