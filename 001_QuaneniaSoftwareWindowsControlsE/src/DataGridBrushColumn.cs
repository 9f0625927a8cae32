using System;
using System.Windows;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid.Primitives;
using System.Diagnostics.CodeAnalysis;

namespace QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid {

	/// <summary>
	/// Represents a column in a <see cref="DataGrid"/> that is bound to a Windows Presentation Framework <see cref="Brush"/>.
	/// </summary>
	public class DataGridBrushColumn : DataGridTypeSpecificEditBoxColumnBase<Brush> {

		/// <summary>
		/// Identifies the <see cref="BrushPreviewVisibility"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty BrushPreviewVisibilityProperty = BrushEditBox.BrushPreviewVisibilityProperty.AddOwner(typeof(DataGridBrushColumn), new FrameworkPropertyMetadata(Visibility.Visible, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Identifies the <see cref="IsAlphaComponentEditable"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsAlphaComponentEditableProperty = BrushEditBox.IsAlphaComponentEditableProperty.AddOwner(typeof(DataGridBrushColumn), new FrameworkPropertyMetadata(true, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Identifies the <see cref="IsAlphaComponentVisible"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsAlphaComponentVisibleProperty = BrushEditBox.IsAlphaComponentVisibleProperty.AddOwner(typeof(DataGridBrushColumn), new FrameworkPropertyMetadata(true, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Initializes static members of the <see cref="DataGridBrushColumn" /> class.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static DataGridBrushColumn() {
			DataGridPartEditBoxColumnBase.DropDownButtonVisibilityProperty.OverrideMetadata(typeof(DataGridBrushColumn), new FrameworkPropertyMetadata(Visibility.Visible, DataGridPartEditBoxColumnBase.DropDownButtonVisibilityProperty.DefaultMetadata.PropertyChangedCallback));
		}

		/// <summary>
		/// Applies values that use the platform-standard for all elements.
		/// </summary>
		/// <param name="targetElement">The element that needs to have its standard values applied.</param>
		protected override void ApplyStandardValues(FrameworkElement targetElement) {
			if (targetElement is BrushEditBox) {
				ApplyValue(BrushPreviewVisibilityProperty, targetElement, BrushEditBox.BrushPreviewVisibilityProperty);
				ApplyValue(IsAlphaComponentEditableProperty, targetElement, BrushEditBox.IsAlphaComponentEditableProperty);
				ApplyValue(IsAlphaComponentVisibleProperty, targetElement, BrushEditBox.IsAlphaComponentVisibleProperty);
			}
			base.ApplyStandardValues(targetElement);
		}

		/// <summary>
		/// Gets or sets whether <strong>BrushEditBox</strong> part's brush preview is visible.
		/// </summary>
		/// <returns>An object that specifies whether brush preview is visible.</returns>
		public Visibility BrushPreviewVisibility {
			get { return (Visibility)GetValue(BrushPreviewVisibilityProperty); }
			set { SetValue(BrushPreviewVisibilityProperty, value); }
		}

		/// <summary>
		/// Returns the type used to generate a column's edit element.
		/// </summary>
		/// <returns>The type of edit box.</returns>
		protected override Type? GetEditBoxType() {
			return typeof(BrushEditBox);
		}

		/// <summary>
		/// Gets or sets whether the alpha component of the <see cref="T:System.Windows.Media.Color" /> used to create the <see cref="T:System.Windows.Media.Brush" /> is editable.
		/// </summary>
		/// <value>
		/// True if the alpha component of the <see cref="T:System.Windows.Media.Color" /> used to create the <see cref="T:System.Windows.Media.Brush" /> is editable; otherwise, false. The default is true.
		/// </value>
		/// <returns>
		/// True if the alpha component of the <see cref="T:System.Windows.Media.Color" /> used to create the <see cref="T:System.Windows.Media.Brush" /> is editable; otherwise, false. The default is true.
		/// </returns>
		public bool IsAlphaComponentEditable {
			get { return (bool)GetValue(IsAlphaComponentEditableProperty); }
			set { SetValue(IsAlphaComponentEditableProperty, value); }
		}

		/// <summary>
		/// Gets or sets whether <strong>BrushEditBox</strong> part's alpha component is visible.
		/// </summary>
		/// <returns>True if <strong>BrushEditBox</strong> part's alpha component is visible; otherwise false.</returns>
		public bool IsAlphaComponentVisible {
			get { return (bool)GetValue(IsAlphaComponentVisibleProperty); }
			set { SetValue(IsAlphaComponentVisibleProperty, value); }
		}
	}
}
