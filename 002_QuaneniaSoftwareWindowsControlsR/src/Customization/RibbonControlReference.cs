using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Media;
using QuaneniaSoftware.Products.Ribbon;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
using QuaneniaSoftware.Windows.Controls.Ribbon;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
using QuaneniaSoftware.Windows;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Customization {
    /// <summary>
    /// Represents a Ribbon control reference.
    /// </summary>
	[SuppressMessage("Microsoft.Design", "CA1036:OverrideMethodsOnComparableTypes")]
    public class RibbonControlReference : DependencyObject, IComparable {

        /// <summary>
        /// Identifies the <see cref="Control"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ControlProperty = DependencyProperty.Register("Control", typeof(UIElement), typeof(RibbonControlReference), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// Identifies the <see cref="ControlType"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ControlTypeProperty = DependencyProperty.Register("ControlType", typeof(CommonControlType), typeof(RibbonControlReference), new FrameworkPropertyMetadata(CommonControlType.Other));

        /// <summary>
        /// Identifies the <see cref="Label"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty LabelProperty = DependencyProperty.Register("Label", typeof(string), typeof(RibbonControlReference), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// Identifies the <see cref="ImageSource"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ImageSourceProperty = DependencyProperty.Register("ImageSource", typeof(ImageSource), typeof(RibbonControlReference), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// Initializes a new instance of the <see cref="RibbonControlReference"/> class.
        /// </summary>
        public RibbonControlReference(UIElement control) {
            this.Control = control;
            if (control is Separator) {
                this.Label = SR.GetString(SRName.UICustomizeQatSeparatorText);
            }
            else {
                string strScreenTipHeader = ScreenTipService.GetScreenTipHeader(control) as string;
                if (strScreenTipHeader != null) {
                    this.Label = strScreenTipHeader;
                }
                else {
                    string strLabel = RibbonControlService.GetLabel(control);
                    if (strLabel != null) {
                        this.Label = strLabel;
                    }
                    else {
                        this.Label = string.Empty;
                    }
                }
            }

            this.ImageSource = RibbonControlService.GetImageSourceSmall(control);

            if (control is Button) {
                this.ControlType = CommonControlType.Button;
            }
            else if (control is CheckBox) {
                this.ControlType = CommonControlType.CheckBox;
            }
            else if (control is ComboBoxBase) {
                this.ControlType = CommonControlType.ComboBox;
            }
            else if (control is Group) {
                this.ControlType = CommonControlType.Group;
            }
            else if (control is PopupButton) {
                this.ControlType = CommonControlType.PopupButton;
            }
            else if (control is RadioButton) {
                this.ControlType = CommonControlType.RadioButton;
            }
            else if (control is SplitButton) {
                this.ControlType = CommonControlType.SplitButton;
            }
            else if (control is TextBoxBase) {
                this.ControlType = CommonControlType.TextBox;
            }
		}

        /// <summary>
        /// Compares this instance to a specified object.
        /// </summary>
        /// <param name="obj">An object to compare with this instance.</param>
        /// <returns>
        /// A signed number indicating the relative values of this instance and the <c>obj</c> parameter.
        /// </returns>
		[SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
        int IComparable.CompareTo(object obj) {
			RibbonControlReference other = (RibbonControlReference)obj;
			
			if (this.Label == null) {
				return 0;
			}
			else if (other.Label == null) {
				return 0;
			}
			else {
				return string.Compare(this.Label, other.Label, true, System.Globalization.CultureInfo.CurrentCulture);
			}
		}

        /// <summary>
        /// Gets or sets the Ribbon control being referenced.
        /// </summary>
        public UIElement Control {
			get { return (UIElement)this.GetValue(ControlProperty); }
			set { this.SetValue(ControlProperty, value); }
		}

		/// <summary>
		/// Gets or sets the common type of the Ribbon control.
		/// </summary>
		public CommonControlType ControlType {
			get { return (CommonControlType)this.GetValue(ControlTypeProperty); }
			set { this.SetValue(ControlTypeProperty, value); }
		}

		/// <summary>
		/// Gets or sets the image for the Ribbon control referenced.
		/// </summary>
		public ImageSource ImageSource {
			get { return (ImageSource)this.GetValue(ImageSourceProperty); }
			set { this.SetValue(ImageSourceProperty, value); }
		}

        /// <summary>
        /// Returns a value indicating if the control has been added to a collection of items.
        /// </summary>
        /// <param name="items">A collection of items.</param>
        /// <returns>
        /// <c>true</c> if the control has been added to the collection of items; otherwise, <c>false</c>.
        /// </returns>
        public bool IsAlreadyAdded(DeferrableObservableCollection<RibbonControlReference> items) {
			foreach (RibbonControlReference itemReference in items) {
				if (itemReference.Control == this.Control) return true;
				if (itemReference.Control.GetType() == this.Control.GetType()) {	// Must be the same type too
					if (RibbonControlService.GetId(this.Control) != null) {
						if (RibbonControlService.GetId(itemReference.Control) == RibbonControlService.GetId(this.Control)) return true;
					}
				}
				if (CloneService.GetCloneSource(itemReference.Control) == this.Control) return true;
			}
			return false;
		}

        /// <summary>
        /// Gets or sets the label for the Ribbon control.
        /// </summary>
        public string Label {
			get { return (string)this.GetValue(LabelProperty); }
			set { this.SetValue(LabelProperty, value); }
		}

        /// <summary>
        /// Clones an instance of the item.
        /// </summary>
        /// <returns>A new instance of the item.</returns>
        public UIElement Clone() {
			if (this.Control is Separator) return new Separator();
			else return CloneService.CreateClone(this.Control);
		}
    }
}
