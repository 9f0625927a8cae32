#define CODE_ANALYSIS

using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using QuaneniaSoftware.Windows;
using QuaneniaSoftware.Windows.Controls.Ribbon;
using QuaneniaSoftware.Windows.Controls.Ribbon.Collections;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
using QuaneniaSoftware.Windows.Media;
using System.ComponentModel;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {
	/// <summary>
    /// Represents a gallery item.
    /// </summary>
    public class GalleryItem : System.Windows.Controls.Button {

        #region Dependency Properties and Events

        /// <summary>Identifies the <see cref="E:QuaneniaSoftware.Windows.Controls.Ribbon.Controls.GalleryItem.ScreenTipClosing" /> routed event.</summary>
        public static readonly RoutedEvent ScreenTipClosingEvent = ScreenTipService.ScreenTipClosingEvent.AddOwner(typeof(GalleryItem));

        /// <summary>Identifies the <see cref="E:QuaneniaSoftware.Windows.Controls.Ribbon.Controls.GalleryItem.ScreenTipOpening" /> routed event.</summary>
        public static readonly RoutedEvent ScreenTipOpeningEvent = ScreenTipService.ScreenTipOpeningEvent.AddOwner(typeof(GalleryItem));

        private static readonly DependencyPropertyKey CanZoomInPropertyKey = DependencyProperty.RegisterReadOnly("CanZoomIn", typeof(bool), typeof(GalleryItem), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the <see cref="CanZoomIn"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty CanZoomInProperty = CanZoomInPropertyKey.DependencyProperty;
        private static readonly DependencyPropertyKey IsMouseOverBoundsPropertyKey = DependencyProperty.RegisterReadOnly("IsMouseOverBounds", typeof(bool), typeof(GalleryItem), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the <see cref="IsMouseOverBounds"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsMouseOverBoundsProperty = IsMouseOverBoundsPropertyKey.DependencyProperty;
        private static readonly DependencyPropertyKey IsSelectedPropertyKey = DependencyProperty.RegisterReadOnly("IsSelected", typeof(bool), typeof(GalleryItem), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the <see cref="IsSelected"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsSelectedProperty = IsSelectedPropertyKey.DependencyProperty;

        /// <summary>
        /// Identifies the <see cref="ScreenTipDescription"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ScreenTipDescriptionProperty = ScreenTipService.ScreenTipDescriptionProperty.AddOwner(typeof(GalleryItem));

        /// <summary>
        /// Identifies the <see cref="ScreenTipFooter"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ScreenTipFooterProperty = ScreenTipService.ScreenTipFooterProperty.AddOwner(typeof(GalleryItem));

        /// <summary>
        /// Identifies the <see cref="ScreenTipHeader"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ScreenTipHeaderProperty = ScreenTipService.ScreenTipHeaderProperty.AddOwner(typeof(GalleryItem));

        /// <summary>
        /// Identifies the <see cref="ScreenTipHelpUri"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ScreenTipHelpUriProperty = ScreenTipService.ScreenTipHelpUriProperty.AddOwner(typeof(GalleryItem));

        /// <summary>
        /// Identifies the <see cref="ScreenTipImageSource"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ScreenTipImageSourceProperty = ScreenTipService.ScreenTipImageSourceProperty.AddOwner(typeof(GalleryItem));

        /// <summary>Occurs before any screen tip on the control is closed.</summary>
        [Description("Occurs before any screen tip on the control is closed.")]
        public event RoutedEventHandler ScreenTipClosing {
            add { this.AddHandler(ScreenTipClosingEvent, value); }
            remove { this.RemoveHandler(ScreenTipClosingEvent, value); }
        }

        /// <summary>Occurs before any screen tip on the control is opened.</summary>
        [Description("Occurs before any screen tip on the control is opened.")]
        public event RoutedEventHandler ScreenTipOpening {
            add { this.AddHandler(ScreenTipOpeningEvent, value); }
            remove { this.RemoveHandler(ScreenTipOpeningEvent, value); }
        }
        #endregion

        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
        static GalleryItem() {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(GalleryItem), new FrameworkPropertyMetadata(typeof(GalleryItem)));
            EventManager.RegisterClassHandler(typeof(GalleryItem), System.Windows.Controls.Primitives.ButtonBase.ClickEvent, new RoutedEventHandler(OnClickRouted));
            EventManager.RegisterClassHandler(typeof(GalleryItem), GalleryItem.ScreenTipClosingEvent, new RoutedEventHandler(OnScreenTipClosingRouted));
            EventManager.RegisterClassHandler(typeof(GalleryItem), GalleryItem.ScreenTipOpeningEvent, new RoutedEventHandler(OnScreenTipOpeningRouted));
        }

        /// <summary>
        /// Gets the gallery that contains this item.
        /// </summary>
        internal GalleryBase Gallery {
            get { return (GalleryBase)VisualTreeHelperExtended.GetAncestor(this, typeof(GalleryBase)); }
        }

        /// <summary>
        /// Occurs when the <see cref="System.Windows.Controls.Primitives.ButtonBase.Click"/> event occurs.
        /// </summary>
        private static void OnClickRouted(object sender, RoutedEventArgs e) {
            GalleryItem item = (GalleryItem)sender;

            if (e.OriginalSource == item) {
                GalleryBase gallery = item.Gallery;
                if (gallery != null) {
                    gallery.OnItemClicked(item, ExecuteReason.Unknown);
                    e.Handled = true;
                }
            }
        }

        /// <summary>
        /// Occurs when the <see cref="ScreenTipClosingEvent"/> event occurs.
        /// </summary>
        private static void OnScreenTipClosingRouted(object sender, RoutedEventArgs e) { ((GalleryItem)sender).OnScreenTipClosing(e); }

        /// <summary>
        /// Occurs when the <see cref="ScreenTipOpeningEvent"/> event occurs.
        /// </summary>
        private static void OnScreenTipOpeningRouted(object sender, RoutedEventArgs e) { ((GalleryItem)sender).OnScreenTipOpening(e); }

        public bool CanZoomIn {
            get { return (bool)this.GetValue(CanZoomInProperty); }
            internal set { this.SetValue(CanZoomInPropertyKey, value); }
        }

        /// <summary>
        /// Gets whether the mouse is over the bounds of the gallery item.
        /// </summary>
        /// <returns>A value indicating whether the mouse is over the bounds of the gallery item.</returns>
        public bool IsMouseOverBounds {
            get { return (bool)this.GetValue(IsMouseOverBoundsProperty); }
            private set { this.SetValue(IsMouseOverBoundsPropertyKey, value); }
        }

        /// <summary>
        /// Gets whether this gallery item is currently selected.
        /// </summary>
        public bool IsSelected {
            get { return (bool)this.GetValue(IsSelectedProperty); }
            internal set { this.SetValue(IsSelectedPropertyKey, value); }
        }

        /// <summary>Called before the MouseEnter event occurs.</summary>
        /// <param name="e">The <see cref="T:System.Windows.Input.MouseEventArgs"/> instance containing the event data.</param>
        protected override void OnMouseEnter(System.Windows.Input.MouseEventArgs e) {
            base.OnMouseEnter(e);
            if(!this.IsMouseOverBounds)
                this.IsMouseOverBounds = true;
        }

        /// <summary>
        /// Called before the <see cref="E:System.Windows.UIElement.MouseLeave" /> event occurs.
        /// </summary>
        /// <param name="e">The <see cref="T:System.Windows.Input.MouseEventArgs" /> that contains the event data.</param>
        protected override void OnMouseLeave(System.Windows.Input.MouseEventArgs e) {
            base.OnMouseLeave(e);
            if(this.IsMouseOverBounds)
                this.IsMouseOverBounds = false;
        }

        /// <summary>
        /// Called before the <see cref="E:System.Windows.UIElement.MouseMove" /> event occurs.
        /// </summary>
        /// <param name="e">The <see cref="T:System.Windows.Input.MouseEventArgs" /> that contains the event data.</param>
        protected override void OnMouseMove(System.Windows.Input.MouseEventArgs e) {
            base.OnMouseMove(e);

            GalleryBase gallery = this.Gallery;
            if(gallery != null)
                gallery.OnItemMouseEntered(this);

            Rect bounds = new Rect(new Point(0, 0), this.RenderSize);
            bool isMouseOverBounds = bounds.Contains(e.GetPosition(this));
            if(this.IsMouseOverBounds != isMouseOverBounds)
                this.IsMouseOverBounds = isMouseOverBounds;
        }

        /// <summary>
        /// Raises the <see cref="ScreenTipClosingEvent"/> routed event.
        /// </summary>
        /// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "OnScreen")]
        protected virtual void OnScreenTipClosing(RoutedEventArgs e) {
        }

        /// <summary>
        /// Raises the <see cref="ScreenTipOpeningEvent"/> routed event.
        /// </summary>
        /// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "OnScreen")]
        protected virtual void OnScreenTipOpening(RoutedEventArgs e) {
        }

        /// <summary>
        /// Gets or sets the screen tip content describing the functionality provided by the control element.
        /// </summary>
        [Localizability(LocalizationCategory.ToolTip)]
        public object ScreenTipDescription {
            get { return this.GetValue(ScreenTipDescriptionProperty); }
            set { this.SetValue(ScreenTipDescriptionProperty, value); }
        }

        /// <summary>
        /// Gets or sets the screen tip footer content.
        /// </summary>
        [Localizability(LocalizationCategory.ToolTip)]
        public object ScreenTipFooter {
            get { return this.GetValue(ScreenTipFooterProperty); }
            set { this.SetValue(ScreenTipFooterProperty, value); }
        }

        /// <summary>
        /// Gets or sets the screen tip header content.
        /// </summary>
        [Localizability(LocalizationCategory.ToolTip)]
        public object ScreenTipHeader {
            get { return this.GetValue(ScreenTipHeaderProperty); }
            set { this.SetValue(ScreenTipHeaderProperty, value); }
        }

        /// <summary>
        /// Gets or sets where the help file is located.
        /// </summary>
        public Uri ScreenTipHelpUri {
            get { return (Uri)this.GetValue(ScreenTipHelpUriProperty); }
            set { this.SetValue(ScreenTipHelpUriProperty, value); }
        }

        /// <summary>
        /// Gets or sets an image to be displayed on the screen tip.
        /// </summary>
        public ImageSource ScreenTipImageSource {
            get { return (ImageSource)this.GetValue(ScreenTipImageSourceProperty); }
            set { this.SetValue(ScreenTipImageSourceProperty, value); }
        }
    }
}
