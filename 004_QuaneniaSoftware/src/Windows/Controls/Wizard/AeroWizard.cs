using System.Windows;
using System.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Wizard
{
	/// <summary>Represents a Wizard control that has an Aero style.</summary>
	public class AeroWizard : Wizard
	{
		/// <summary>
		/// Identifies the <see cref="AeroWizard.Icon"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IconProperty = DependencyProperty.Register("Icon", typeof(ImageSource), typeof(AeroWizard), new FrameworkPropertyMetadata(null));

		/// <summary>
		/// Initializes the <see cref="AeroWizard"/> class.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static AeroWizard() {
			DefaultStyleKeyProperty.OverrideMetadata(typeof(AeroWizard), new FrameworkPropertyMetadata(typeof(AeroWizard)));
		}

		/// <summary>
		/// Gets or sets the icon displayed in the title bar.
		/// </summary>
		/// <value>The icon displayed in the title bar.</value>
		public ImageSource Icon {
			get { return (ImageSource)GetValue(IconProperty); }
			set { SetValue(IconProperty, value); }
		}
	}
}
