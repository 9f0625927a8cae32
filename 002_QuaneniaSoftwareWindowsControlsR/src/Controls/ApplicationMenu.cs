#define CODE_ANALYSIS

using System;
using System.Collections;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Shapes;
using QuaneniaSoftware.Windows;
using QuaneniaSoftware.Windows.Controls.Ribbon;
using QuaneniaSoftware.Windows.Controls.Ribbon.Collections;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
using QuaneniaSoftware.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {

	/// <summary>
    /// Represents a menu exposed by the <see cref="ApplicationButton"/>.
    /// </summary>
    [TemplatePart(Name = AdditionalContentPartName, Type = typeof(ContentPresenter))]
    [TemplatePart(Name = ApplicationButtonPartName, Type = typeof(System.Windows.Shapes.Rectangle))]
    public class ApplicationMenu : ItemsControlBase, QuaneniaSoftware.Windows.ILogicalParent {

        private const string AdditionalContentPartName = "PART_AdditionalContent";
        private const string ApplicationButtonPartName = "PART_ApplicationButton";
        private RibbonControlCollection<UIElement> footerButtons;
        private WeakReference applicationButtonReference;

        /// <summary>
        /// Identifies the <see cref="AdditionalContent"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty AdditionalContentProperty = DependencyProperty.Register("AdditionalContent", typeof(object), typeof(ApplicationMenu), new FrameworkPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Identifies the <see cref="CornerRadius"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty CornerRadiusProperty = DependencyProperty.Register("CornerRadius", typeof(double), typeof(ApplicationMenu), new FrameworkPropertyMetadata((double)2));
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
        static ApplicationMenu() {
            Control.IsTabStopProperty.OverrideMetadata(typeof(ApplicationMenu), new FrameworkPropertyMetadata(false));
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ApplicationMenu), new FrameworkPropertyMetadata(typeof(ApplicationMenu)));

            ItemsControlBase.KeyTipAccessTextProperty.OverrideMetadata(typeof(ApplicationMenu), new FrameworkPropertyMetadata("F", null, KeyTipService.CoerceAccessText));
            KeyTipService.IsKeyTipScopeProperty.OverrideMetadata(typeof(ApplicationMenu), new FrameworkPropertyMetadata(true));

            UIElement.FocusableProperty.OverrideMetadata(typeof(ApplicationMenu), new FrameworkPropertyMetadata(false));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ApplicationMenu"/> class.
        /// </summary>
        public ApplicationMenu() {
            if(BrowserInteropHelper.IsBrowserHosted)
                this.CornerRadius = 0;
        }

        // ILogicalParent

        void QuaneniaSoftware.Windows.ILogicalParent.AddLogicalChild(object child) { this.AddLogicalChild(child); }

        void QuaneniaSoftware.Windows.ILogicalParent.RemoveLogicalChild(object child) { this.RemoveLogicalChild(child); }

        /// <summary>
        /// Gets the content presenter for the additional content.
        /// </summary>
        internal ContentPresenter AdditionalContentControl {
            get { return this.GetTemplateChild(AdditionalContentPartName) as ContentPresenter; }
        }

        /// <summary>
        /// Gets the application button.
        /// </summary>
        private System.Windows.Shapes.Rectangle ApplicationButton {
            get { return this.GetTemplateChild(ApplicationButtonPartName) as System.Windows.Shapes.Rectangle; }
        }

        /// <summary>
        /// Gets the bounds of the additional content.
        /// </summary>
        /// <param name="relativeTo">A <see cref="UIElement"/> to which the return rectangle will be relative.</param>
        /// <returns>
        /// A <see cref="Rect"/> representing the additional content's boundaries.
        /// </returns>
        internal Rect GetAdditionalContentBounds(UIElement relativeTo) {
            Rect retVal = Rect.Empty;
            ContentPresenter contentPresenter = this.AdditionalContentControl;
            if (contentPresenter != null) {
                retVal = new Rect(new Point(0, 0), contentPresenter.RenderSize);
                retVal = new Rect(retVal.Left - 1, retVal.Top + 1, retVal.Width + 1, retVal.Height - 1);
                GeneralTransform transform = contentPresenter.TransformToVisual(relativeTo);
                retVal = transform.TransformBounds(retVal);
            }

            return retVal;
        }

        /// <summary>
        /// Updates the content of the application button with a brush version of the provided <see cref="ApplicationButton"/>.
        /// </summary>
        /// <param name="button"><see cref="QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.ApplicationButton"/> that provides the button content.</param>
        internal void UpdateApplicationButton(ApplicationButton button) {
            this.ApplyTemplate();
            if (this.ApplicationButton != null) {
                this.ApplicationButton.Fill = new VisualBrush(button);
                this.applicationButtonReference = new WeakReference(button);

                Point point1 = new Point(0, 0);
                Point point2 = new Point(0, 0);
                if (!BrowserInteropHelper.IsBrowserHosted) {
                    try {
                        point1 = button.PointToScreen(new Point(0, 0));
                        point2 = this.PointToScreen(new Point(0, -26));
                    } catch (InvalidOperationException) { // If the handle doesn't exist yet, Window.PointToScreen throws an invalid op exception
                    }
                }

                Rectangle ab = this.ApplicationButton;
                ab.Visibility = (point1.Y == point2.Y ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed);

                if (this.ApplicationButton.Visibility == System.Windows.Visibility.Visible)
                    this.ApplicationButton.RenderTransform = new TranslateTransform(point1.X - point2.X, -26);
            }
        }

        /// <summary>
        /// Gets or sets the content displayed at the bottom of the <see cref="ApplicationMenu"/>.
        /// </summary>
        public object AdditionalContent {
            get { return this.GetValue(ApplicationMenu.AdditionalContentProperty); }
            set { this.SetValue(ApplicationMenu.AdditionalContentProperty, value); }
        }
        public double CornerRadius {
            get { return (double)this.GetValue(ApplicationMenu.CornerRadiusProperty); }
            set { this.SetValue(ApplicationMenu.CornerRadiusProperty, value); }
        }

        /// <summary>
        /// Gets the collection of buttons displayed in the footer of menu.
        /// </summary>
        /// <value>A collection of items that can contain any type, including mixed types.</value>
        public RibbonControlCollection<UIElement> FooterButtons {
            get {
                if (this.footerButtons == null)
                    this.footerButtons = new RibbonControlCollection<UIElement>(this, ControlContext.ApplicationMenuFooterButton, VariantSize.Medium);
                return this.footerButtons;
            }
        }

        /// <summary>
        /// Gets an enumerator that is used to iterate the logical children.
        /// </summary>
        /// <returns>A <see cref="IEnumerator"/> that is used to iterate the logical children.</returns>
        protected override IEnumerator LogicalChildren {
            get {
                ArrayList children = new ArrayList();
                IEnumerator enumerator = base.LogicalChildren;
                if (enumerator != null) {
                    enumerator.Reset();
                    while (enumerator.MoveNext())
                        children.Add(enumerator.Current);
                }

                children.AddRange(this.FooterButtons);

                return children.Count > 0 ? children.GetEnumerator() : null;
            }
        }

        /// <summary>
        /// Raises the <see cref="UIElement.MouseLeftButtonDown"/> event.
        /// </summary>
        /// <param name="e">The <see cref="MouseButtonEventArgs"/> that contains the event data.</param>
        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e) {
            base.OnMouseLeftButtonDown(e);

            if (this.ApplicationButton != null) {
                if ((this.ApplicationButton.Visibility == System.Windows.Visibility.Visible) && (this.ApplicationButton.IsMouseOver)) {
                    if ((this.applicationButtonReference != null) && (this.applicationButtonReference.IsAlive))
                        ((ApplicationButton)this.applicationButtonReference.Target).HandleMouseDownFromMenu(e, true);
                }
            }
        }

        /// <summary>
        /// Validates the items contained in the control to assure it is the correct type.
        /// </summary>
        /// <param name="items">A collection of items.</param>
        protected override void OnValidateItems(IList items) {
            foreach (object item in items) {
                if (Array.IndexOf(new Type[] { typeof(ApplicationMenu), typeof(ButtonGroup), typeof(ContextualTabGroup), typeof(Group), typeof(Menu), typeof(Ribbon), typeof(RowPanel), typeof(StackPanel), typeof(Tab) }, item.GetType()) != -1)
                    throw new ArgumentException("Invalid control type added as child.");
            }
        }
    }
}
