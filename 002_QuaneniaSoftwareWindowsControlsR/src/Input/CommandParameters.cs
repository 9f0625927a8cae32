// Command parameters and command helpers of the QuaneniaSoftware.Windows.Controls.Ribbon.Input namespace
// that the ribbon's controls use; the ribbon's source lacks them.
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Input {

	/// <summary>What a value command parameter asks the command to do.</summary>
	public enum ValueCommandParameterAction {
		Commit,
		Preview,
		CancelPreview,
	}

	/// <summary>A command parameter that carries the checked state of the control that executes the command.</summary>
	public interface ICheckableCommandParameter {
		bool Handled { get; set; }
		bool? IsChecked { get; set; }
	}

	/// <summary>A command parameter that carries a value between a control and its command.</summary>
	public interface IValueCommandParameter {
		ValueCommandParameterAction Action { get; set; }
		Exception ConversionException { get; set; }
		bool Handled { get; set; }
		object PreviewValue { get; set; }
		object UpdatedValue { get; set; }
		object Value { get; set; }
	}

	/// <summary>Supplies the label, images and screen tip of the controls that use a command.</summary>
	public interface IRibbonCommandUIProvider {
		ImageSource ImageSourceLarge { get; }
		ImageSource ImageSourceSmall { get; }
		string Label { get; }
		object ScreenTipDescription { get; }
		object ScreenTipFooter { get; }
		object ScreenTipHeader { get; }
		Uri ScreenTipHelpUri { get; }
		ImageSource ScreenTipImageSource { get; }
	}

	public class CheckableCommandParameter : ICheckableCommandParameter {
		public bool Handled { get; set; }
		public bool? IsChecked { get; set; }
	}

	public class ObjectValueCommandParameter : IValueCommandParameter {
		public ValueCommandParameterAction Action { get; set; }
		public Exception ConversionException { get; set; }
		public bool Handled { get; set; }
		public object PreviewValue { get; set; }
		public object UpdatedValue { get; set; }
		public object Value { get; set; }
	}

	public class StringValueCommandParameter : ObjectValueCommandParameter {
	}

	/// <summary>Finds the UI provider of a command.</summary>
	internal static class RibbonCommandUIManager {
		internal static IRibbonCommandUIProvider GetProvider(ICommand command) {
			return command as IRibbonCommandUIProvider;
		}
	}

	public partial class RibbonCommand {
		/// <summary>Returns whether the command of the source can execute.</summary>
		internal static bool CanExecute(ICommandSource source) {
			return __CanExecute(source);
		}

		internal static bool GetCanExecute(ICommandSource source) {
			return __CanExecute(source);
		}

		/// <summary>Updates the enabled state of one command source.</summary>
		internal static void UpdateSingle(ICommandSource source) {
			if (source is ControlBase)
				((ControlBase)source).InvalidateCanExecute();
			else if (source is ItemsControlBase)
				((ItemsControlBase)source).InvalidateCanExecute();
		}
	}
}
