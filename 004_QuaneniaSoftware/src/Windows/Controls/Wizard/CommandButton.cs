using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Wizard {
	/// <summary>
	/// Represents a button with a title and additional text.
	/// </summary>
	public class CommandButton : Button {
		
		#region Static Fields

		/// <summary>
		/// Identifies the <see cref="CommandButton.BackgroundHover"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty BackgroundHoverProperty = DependencyProperty.Register("BackgroundHover", typeof(Brush), typeof(CommandButton), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsRender));

		/// <summary>
		/// Identifies the <see cref="CommandButton.BackgroundPressed"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty BackgroundPressedProperty = DependencyProperty.Register("BackgroundPressed", typeof(Brush), typeof(CommandButton), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsRender));

		/// <summary>
		/// Identifies the <see cref="CommandButton.BulletTemplate"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty BulletTemplateProperty = DependencyProperty.Register("BulletTemplate", typeof(DataTemplate), typeof(CommandButton), new FrameworkPropertyMetadata(null));
		
		/// <summary>
		/// Identifies the <see cref="CommandButton.Title"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty TitleProperty = DependencyProperty.Register("Title", typeof(string), typeof(CommandButton), new FrameworkPropertyMetadata(null));
		
		#endregion

		#region Static Constructor

		/// <summary>
		/// Initializes the <see cref="CommandButton"/> class.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static CommandButton() {
			DefaultStyleKeyProperty.OverrideMetadata(typeof(CommandButton), new FrameworkPropertyMetadata(typeof(CommandButton)));
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets the background visual when the mouse is over the button.
		/// </summary>
		/// <value>The background visual when the mouse is over the button.</value>
		public Brush BackgroundHover {
			get { return (Brush)GetValue(BackgroundHoverProperty); }
			set { SetValue(BackgroundHoverProperty, value); }
		}

		/// <summary>
		/// Gets or sets the background visual when the mouse button is pressed.
		/// </summary>
		/// <value>The background visual when the mouse button is pressed.</value>
		public Brush BackgroundPressed {
			get { return (Brush)GetValue(BackgroundPressedProperty); }
			set { SetValue(BackgroundPressedProperty, value); }
		}

		/// <summary>
		/// Gets or sets the template for displaying bullets.
		/// </summary>
		/// <value>The template for displaying bullets.</value>
		public DataTemplate BulletTemplate {
			get { return (DataTemplate)GetValue(BulletTemplateProperty); }
			set { SetValue(BulletTemplateProperty, value); }
		}

		/// <summary>
		/// Gets or sets the title.
		/// </summary>
		/// <value>The title.</value>
		public string Title {
			get { return (string)GetValue(TitleProperty); }
			set { SetValue(TitleProperty, value); }
		}

		#endregion

	}

}
