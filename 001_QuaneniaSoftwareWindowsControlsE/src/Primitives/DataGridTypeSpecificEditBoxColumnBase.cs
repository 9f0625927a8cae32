using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using Microsoft.Windows.Controls;
using QuaneniaSoftware.Windows.Controls.Editors.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Editors.Interop.DataGrid.Primitives {

	/// <summary>
	/// Represents serves as a base class to all type-specific edit box columns for <strong>DataGrid</strong> controls.
	/// </summary>
	/// <typeparam name="T">
	/// The type of value that will be edited by the column.
	/// </typeparam>
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	public abstract class DataGridTypeSpecificEditBoxColumnBase<T> : DataGridPartEditBoxColumnBase {

		/// <summary>
		/// Identifies the <see cref="PartValueCommitTriggers"/> dependency property.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes")]
		public static readonly DependencyProperty PartValueCommitTriggersProperty = TypeSpecificEditBoxBase<T>.PartValueCommitTriggersProperty.AddOwner(typeof(DataGridTypeSpecificEditBoxColumnBase<T>), new FrameworkPropertyMetadata(PartValueCommitTriggers.PropertyChanged, new PropertyChangedCallback(DataGridBoundColumnBase.OnNotifyablePropertyValueChanged)));

		/// <summary>
		/// Returns the type used to generate a column's edit element.
		/// </summary>
		/// <returns>The type of edit box.</returns>
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")]
		protected abstract Type? GetEditBoxType();

		/// <summary>
		/// Applies values that use the platform-standard for all elements.
		/// </summary>
		/// <param name="targetElement">The element that needs to have its standard values applied.</param>
		protected override void ApplyStandardValues(FrameworkElement targetElement) {
			if (targetElement is TypeSpecificEditBoxBase<T>) ApplyValue(PartValueCommitTriggersProperty, targetElement, TypeSpecificEditBoxBase<T>.PartValueCommitTriggersProperty);
			base.ApplyStandardValues(targetElement);
		}

		/// <summary>
		/// Cancels an edit element from a potentially pending edit.
		/// </summary>
		/// <param name="editingElement">The editing element.</param>
		/// <param name="uneditedValue">The unedited value.</param>
		/// <seealso cref="WPFToolkit:Microsoft.Windows.Controls.DataGridColumn.CancelCellEdit"/>
		protected override void CancelCellEdit(FrameworkElement editingElement, object uneditedValue) {
			DataGridBoundColumnBase.UpdateBindingTarget(editingElement as TypeSpecificEditBoxBase<T>, TypeSpecificEditBoxBase<T>.ValueProperty);
		}

		/// <summary>
		/// Commits a potentially pending edit from an element.
		/// </summary>
		/// <param name="editingElement">The editing element.</param>
		/// <returns>
		/// True if the element was valid and the commit was successful; otherwise, false.
		/// </returns>
		protected override bool CommitCellEdit(FrameworkElement editingElement) {
			if (editingElement is TypeSpecificEditBoxBase<T> element) {
				DataGridBoundColumnBase.UpdateBindingSource(element, TypeSpecificEditBoxBase<T>.ValueProperty);
				return !Validation.GetHasError(element);
			}
			return true;
		}

		/// <summary>
		/// Generates an edit box.
		/// </summary>
		/// <param name="isEditing">if set to <c>true</c> [is editing].</param>
		/// <param name="cell">The cell.</param>
		/// <returns>The edit box part to make editable.</returns>
		protected override PartEditBox? GenerateEditBox(bool isEditing, DataGridCell? cell) {
			Type? editBoxType = GetEditBoxType();
			TypeSpecificEditBoxBase<T>? editBox = null;
			if (cell is not null) {
				if (editBoxType.IsInstanceOfType(cell.Content)) {
					editBox = (TypeSpecificEditBoxBase<T>)cell.Content;
				}
			}
			if (editBox is null) editBox = (TypeSpecificEditBoxBase<T>)Activator.CreateInstance(editBoxType);

			ApplyStandardValues(editBox);
			if (isEditing) editBox.Style = EditingElementStyle;
			else editBox.Style = ElementStyle;

			ApplyBinding(editBox, TypeSpecificEditBoxBase<T>.ValueProperty);
			return editBox;
		}

		/// <summary>
		/// Returns the text associated with the specified <see cref="PartEditBox"/> element.
		/// </summary>
		/// <param name="editBox">The element from which to return the text.</param>
		/// <returns>The underlying value managed by the element.</returns>
		protected override object? GetEditBoxValue(PartEditBox editBox) {
			if (editBox is TypeSpecificEditBoxBase<T> typedElement) return typedElement.Value;
			return default(T);
		}

		/// <summary>
		/// Gets or sets the <see cref="PartValueCommitTriggers"/> that specify upon which selected events the edit value is committed.
		/// </summary>
		/// <value>
		/// A value indicating the selected events upon which the edit value is committed.
		/// </value>
		/// <returns>
		/// A <see cref="PartValueCommitTriggers"/> that specifies the events upon which the edit value is committed.
		/// </returns>
		/// <seealso cref="T:QuaneniaSoftware.Windows.Controls.Editors.Primitives.PartValueCommitTriggers" />
		public PartValueCommitTriggers PartValueCommitTriggers {
			get { return (PartValueCommitTriggers)GetValue(PartValueCommitTriggersProperty); }
			set { SetValue(PartValueCommitTriggersProperty, value); }
		}
	}
}
