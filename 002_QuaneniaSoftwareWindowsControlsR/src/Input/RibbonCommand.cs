using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;


namespace QuaneniaSoftware.Windows.Controls.Ribbon.Input {
	/// <summary>
	/// Represents a command that supports various ribbon-specific UI properties.
	/// </summary>
	public partial class RibbonCommand : RoutedCommand, IRibbonCommandUIProvider {
		
		private ImageSource _imageSourceLarge;
		private ImageSource _imageSourceSmall;
		private string _label;
		private object _screenTipDescription;
		private object _screenTipHeader;
		private Uri _screenTipHelpUri;
		private object _screenTipFooter;
		private ImageSource _screenTipImageSource;
		private object _tag;


		/// <summary>
		/// Occurs when a property value is changed.
		/// </summary>
		[System.ComponentModel.Description("Occurs when a property value is changed.")]
		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;


		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonCommand"/> class.
		/// </summary>
		public RibbonCommand() {}

		
		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonCommand"/> class.
		/// </summary>
		/// <param name="name">The command name.</param>
		/// <param name="ownerType">The owner type.</param>
		public RibbonCommand(string name, Type ownerType) : this(name, ownerType, null, (ImageSource)null, (ImageSource)null, null, null) {}

		
		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonCommand"/> class.
		/// </summary>
		/// <param name="name">The command name.</param>
		/// <param name="ownerType">The owner type.</param>
		/// <param name="label">The label.</param>
		public RibbonCommand(string name, Type ownerType, string label) : this(name, ownerType, label, (ImageSource)null, (ImageSource)null, null, null) {}
		
		
		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonCommand"/> class.
		/// </summary>
		/// <param name="name">The command name.</param>
		/// <param name="ownerType">The owner type.</param>
		/// <param name="label">The label.</param>
		/// <param name="imageSourceLarge">The source of the large image.</param>
		/// <param name="imageSourceSmall">The source of the small image.</param>
		public RibbonCommand(string name, Type ownerType, string label, string imageSourceLarge, string imageSourceSmall) : this(name, ownerType, label, imageSourceLarge, imageSourceSmall, null, null) {}
		
		
		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonCommand"/> class.
		/// </summary>
		/// <param name="name">The command name.</param>
		/// <param name="ownerType">The owner type.</param>
		/// <param name="label">The label.</param>
		/// <param name="imageSourceLarge">The source of the large image.</param>
		/// <param name="imageSourceSmall">The source of the small image.</param>
		/// <param name="screenTipDescription">The screen tip description.</param>
		public RibbonCommand(string name, Type ownerType, string label, string imageSourceLarge, string imageSourceSmall, object screenTipDescription) : this(name, ownerType, label, imageSourceLarge, imageSourceSmall, screenTipDescription, null) {}
		
		
		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonCommand"/> class.
		/// </summary>
		/// <param name="name">The command name.</param>
		/// <param name="ownerType">The owner type.</param>
		/// <param name="label">The label.</param>
		/// <param name="imageSourceLarge">The source of the large image.</param>
		/// <param name="imageSourceSmall">The source of the small image.</param>
		/// <param name="screenTipDescription">The screen tip description.</param>
		/// <param name="inputGestures">The input gestures.</param>
		public RibbonCommand(string name, Type ownerType, string label, string imageSourceLarge, string imageSourceSmall, object screenTipDescription, InputGestureCollection inputGestures) : this(name, ownerType, label, (!string.IsNullOrEmpty(imageSourceLarge) ? new BitmapImage(new Uri(imageSourceLarge, UriKind.RelativeOrAbsolute)) : null), (!string.IsNullOrEmpty(imageSourceSmall) ? new BitmapImage(new Uri(imageSourceSmall, UriKind.RelativeOrAbsolute)) : null), screenTipDescription, inputGestures) {}

		
		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonCommand"/> class.
		/// </summary>
		/// <param name="name">The command name.</param>
		/// <param name="ownerType">The owner type.</param>
		/// <param name="label">The label.</param>
		/// <param name="imageSourceLarge">The source of the large image.</param>
		/// <param name="imageSourceSmall">The source of the small image.</param>
		public RibbonCommand(string name, Type ownerType, string label, ImageSource imageSourceLarge, ImageSource imageSourceSmall) : this(name, ownerType, label, imageSourceLarge, imageSourceSmall, null, null) {}
		
		
		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonCommand"/> class.
		/// </summary>
		/// <param name="name">The command name.</param>
		/// <param name="ownerType">The owner type.</param>
		/// <param name="label">The label.</param>
		/// <param name="imageSourceLarge">The source of the large image.</param>
		/// <param name="imageSourceSmall">The source of the small image.</param>
		/// <param name="screenTipDescription">The screen tip description.</param>
		public RibbonCommand(string name, Type ownerType, string label, ImageSource imageSourceLarge, ImageSource imageSourceSmall, object screenTipDescription) : this(name, ownerType, label, imageSourceLarge, imageSourceSmall, screenTipDescription, null) {}
		
		
		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonCommand"/> class.
		/// </summary>
		/// <param name="name">The command name.</param>
		/// <param name="ownerType">The owner type.</param>
		/// <param name="label">The label.</param>
		/// <param name="imageSourceLarge">The source of the large image.</param>
		/// <param name="imageSourceSmall">The source of the small image.</param>
		/// <param name="screenTipDescription">The screen tip description.</param>
		/// <param name="inputGestures">The input gestures.</param>
		public RibbonCommand(string name, Type ownerType, string label, ImageSource imageSourceLarge, ImageSource imageSourceSmall, object screenTipDescription, InputGestureCollection inputGestures) : base(name, ownerType, inputGestures) {
			Label = label;
			ImageSourceLarge = imageSourceLarge;
			ImageSourceSmall = imageSourceSmall;
			ScreenTipDescription = screenTipDescription;
		}
		
		
		/// <summary>
		/// Determines whether the command of the specified command source can execute.
		/// </summary>
		/// <param name="source">The command source.</param>
		internal static bool __CanExecute(ICommandSource source) {
			return __CanExecute(source, (IInputElement)null);
		}

		
		/// <summary>
		/// Determines whether the command of the specified command source can execute, falling back to the specified target.
		/// </summary>
		/// <param name="source">The command source.</param>
		/// <param name="target">The command target.</param>
		internal static bool __CanExecute(ICommandSource source, IInputElement target) {
			ICommand command = source.Command;
			if (command != null) {
				object parameter = source.CommandParameter;
				RoutedCommand routedCommand = command as RoutedCommand;
				if (routedCommand != null) {
					IInputElement commandTarget = source.CommandTarget;
					if (commandTarget == null) commandTarget = target;
					if (commandTarget == null) commandTarget = source as IInputElement;
					return routedCommand.CanExecute(parameter, commandTarget);
				}
				else {
					return command.CanExecute(parameter);
				}
			}

			return true;
		}

		
		/// <summary>
		/// Determines whether the specified command can execute for the specified command source.
		/// </summary>
		/// <param name="source">The command source.</param>
		/// <param name="command">The command to execute.</param>
		internal static bool __CanExecute(ICommandSource source, ICommand command) {
			if (command != null) {
				object parameter = source.CommandParameter;
				RoutedCommand routedCommand = command as RoutedCommand;
				if (routedCommand != null) {
					IInputElement target = source.CommandTarget;
					if (target == null) target = source as IInputElement;
					return routedCommand.CanExecute(parameter, target);
				}
				else {
					return command.CanExecute(parameter);
				}
			}

			return true;
		}

		
		/// <summary>
		/// Executes the command of the specified command source if it can execute.
		/// </summary>
		/// <param name="source">The command source.</param>
		internal static void __Execute(ICommandSource source) {
			ICommand command = source.Command;
			if (command != null) {
				object parameter = source.CommandParameter;
				RoutedCommand routedCommand = command as RoutedCommand;
				if (routedCommand != null) {
					IInputElement target = source.CommandTarget;
					if (target == null) target = source as IInputElement;
					if (routedCommand.CanExecute(parameter, target)) routedCommand.Execute(parameter, target);
				}
				else {
					if (command.CanExecute(parameter)) command.Execute(parameter);
				}
			}
		}

		
		/// <summary>
		/// Executes the specified command for the specified command source if it can execute.
		/// </summary>
		/// <param name="source">The command source.</param>
		/// <param name="command">The command to execute.</param>
		internal static void __Execute(ICommandSource source, ICommand command) {
			if (command != null) {
				object parameter = source.CommandParameter;
				RoutedCommand routedCommand = command as RoutedCommand;
				if (routedCommand != null) {
					IInputElement target = source.CommandTarget;
					if (target == null) target = source as IInputElement;
					if (routedCommand.CanExecute(parameter, target)) routedCommand.Execute(parameter, target);
				}
				else {
					if (command.CanExecute(parameter)) command.Execute(parameter);
				}
			}
		}

	#region Properties

		/// <summary>
		/// Gets or sets the large image source.
		/// </summary>
		/// <value>The source of the large image.</value>
		public ImageSource ImageSourceLarge {
			get { return _imageSourceLarge; }
			set {
				if (_imageSourceLarge == value) return;
				_imageSourceLarge = value;
				NotifyPropertyChanged("ImageSourceLarge");
			}
		}


		/// <summary>
		/// Gets or sets the image source the small.
		/// </summary>
		/// <value>The source of the small image.</value>
		public ImageSource ImageSourceSmall {
			get { return _imageSourceSmall; }
			set {
				if (_imageSourceSmall == value) return;
				_imageSourceSmall = value;
				NotifyPropertyChanged("ImageSourceSmall");
			}
		}


		/// <summary>
		/// Gets or sets the label.
		/// </summary>
		[System.Windows.Localizability(System.Windows.LocalizationCategory.Label)]
		public string Label {
			get { return _label; }
			set {
				if (_label == value) return;
				_label = value;
				NotifyPropertyChanged("Label");
			}
		}
		
		
		/// <summary>
		/// Notifies a specific property has changed.
		/// </summary>
		/// <param name="name">The name of the changed property.</param>
		protected void NotifyPropertyChanged(string name) {
			if (PropertyChanged != null) PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(name));
		}
		
		
		/// <summary>
		/// Gets or sets the description displayed within screen tips for the command.
		/// </summary>
		/// <value>The description displayed within screen tips for the command.</value>
		[System.Windows.Localizability(System.Windows.LocalizationCategory.ToolTip)]
		public object ScreenTipDescription {
			get { return _screenTipDescription; }
			set {
				if (_screenTipDescription == value) return;
				_screenTipDescription = value;
				NotifyPropertyChanged("ScreenTipDescription");
			}
		}


		/// <summary>
		/// Gets or sets the footer displayed within screen tips for the command.
		/// </summary>
		/// <value>The footer displayed within screen tips for the command.</value>
		[System.Windows.Localizability(System.Windows.LocalizationCategory.ToolTip)]
		public object ScreenTipFooter {
			get { return _screenTipFooter; }
			set {
				if (_screenTipFooter == value) return;
				_screenTipFooter = value;
				NotifyPropertyChanged("ScreenTipFooter");
			}
		}


		/// <summary>
		/// Gets or sets the header displayed within screen tips for the command.
		/// </summary>
		/// <value>The header displayed within screen tips for the command.</value>
		[System.Windows.Localizability(System.Windows.LocalizationCategory.ToolTip)]
		public object ScreenTipHeader {
			get { return _screenTipHeader; }
			set {
				if (_screenTipHeader == value) return;
				_screenTipHeader = value;
				NotifyPropertyChanged("ScreenTipHeader");
			}
		}


		/// <summary>
		/// Gets or sets the help URI displayed within screen tips for the command.
		/// </summary>
		/// <value>The help URI displayed within screen tips for the command.</value>
		public Uri ScreenTipHelpUri {
			get { return _screenTipHelpUri; }
			set {
				if (_screenTipHelpUri == value) return;
				_screenTipHelpUri = value;
				NotifyPropertyChanged("ScreenTipHelpUri");
			}
		}


		/// <summary>
		/// Gets or sets the image source to display within screen tips for the command.
		/// </summary>
		/// <value>The image source to display within screen tips for the command.</value>
		public ImageSource ScreenTipImageSource {
			get { return _screenTipImageSource; }
			set {
				if (_screenTipImageSource == value) return;
				_screenTipImageSource = value;
				NotifyPropertyChanged("ScreenTipImageSource");
			}
		}


		/// <summary>
		/// Gets or sets a custom data value that is associated with the command instance.
		/// </summary>
		/// <value>A custom data value that is associated with the command instance.</value>
		public object Tag {
			get { return _tag; }
			set { _tag = value; }
		}

	#endregion
	}
}
