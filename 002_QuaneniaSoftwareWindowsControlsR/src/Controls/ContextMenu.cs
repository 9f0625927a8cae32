namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {
  using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
  using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
  using System.Diagnostics.CodeAnalysis;
  using System.Windows;
  using System.Windows.Controls;
  using System.Windows.Controls.Primitives;
  using System.Windows.Automation.Peers;
  using System.Windows.Media;

  /// <summary>
  /// Represents a menu that is available as a pop-up on the Fluent user interface.
  /// </summary>
  public class ContextMenu : System.Windows.Controls.ContextMenu {
    private static readonly DependencyPropertyKey additionalContentPropertyKey;
    private static readonly DependencyPropertyKey isAdditionalContentBelowPropertyKey;

    /// <summary>Identifies the <c>AdditionalContent</c> dependency property.</summary>
    /// <returns>The identifier for the <c>AdditionalContent</c> dependency property.</returns>
    public static readonly DependencyProperty AdditionalContentProperty;
    /// <summary>Identifies the <c>IsAdditionalContentBelow</c> dependency property.</summary>
    /// <returns>The identifier for the <c>IsAdditionalContentBelow</c> dependency property.</returns>
    public static readonly DependencyProperty IsAdditionalContentBelowProperty;
    /// <summary>Identifies the <c>MiniToolBar</c> dependency property.</summary>
    /// <returns>The identifier for the <c>MiniToolBar</c> dependency property.</returns>
    public static readonly DependencyProperty MiniToolBarProperty;

    /// <summary>Initializes the <see cref="ContextMenu"/> class.</summary>
    [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
    static ContextMenu() {
      additionalContentPropertyKey = DependencyProperty.RegisterReadOnly("AdditionalContent", typeof(object), typeof(ContextMenu), new FrameworkPropertyMetadata((PropertyChangedCallback)null));
      isAdditionalContentBelowPropertyKey = DependencyProperty.RegisterReadOnly("IsAdditionalContentBelow", typeof(bool), typeof(ContextMenu), new FrameworkPropertyMetadata(false));
      AdditionalContentProperty = additionalContentPropertyKey.DependencyProperty;
      IsAdditionalContentBelowProperty = isAdditionalContentBelowPropertyKey.DependencyProperty;
      MiniToolBarProperty = DependencyProperty.Register("MiniToolBar", typeof(MiniToolBar), typeof(ContextMenu), new FrameworkPropertyMetadata((PropertyChangedCallback)null));

      FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ContextMenu), new FrameworkPropertyMetadata(typeof(ContextMenu)));
      Popup.PlacementProperty.OverrideMetadata(typeof(ContextMenu), new FrameworkPropertyMetadata(PlacementMode.Bottom));
      EventManager.RegisterClassHandler(typeof(ContextMenu), ControlBase.PreviewClickEvent, new RoutedEventHandler(OnClick));
    }

    /// <summary>
    /// Initializes a new instance of the ContextMenu class.
    /// </summary>
    public ContextMenu() {
      this.MinHeight = 16;
      this.MinWidth = 16;
      this.Placement = PlacementMode.Bottom;

      Menu.SetIsMenuItemInputGestureTextVisible(this, true);

      this.FontFamily = (Ribbon.SystemHasSegoeUIFont ? new FontFamily("Segoe UI") : SystemFonts.MenuFontFamily);
      this.FontSize = RibbonMeasurements.UIFontSize;
    }

    /// <summary>
    /// Occurs when a button is pressed on the ribbon.
    /// </summary>
    /// <param name="sender">The object that triggered the event.</param>
    /// <param name="e">The <see cref="RoutedEventArgs"/> that contains event data.</param>
    private static void OnClick(object sender, RoutedEventArgs e) {
      var contextMenu = (ContextMenu)sender;
      var originalSource = e.OriginalSource as Primitives.ButtonBase;
      if (originalSource != null) {
        if (!originalSource.StaysOpenOnClick)
          contextMenu.IsOpen = false;
      }
      else
        contextMenu.IsOpen = false;
    }

    /// <summary>
    /// Gets additional content to display inside the control.
    /// </summary>
    /// <value>Additional content to display inside the control.</value>
    public object AdditionalContent {
      get { return this.GetValue(AdditionalContentProperty); }
      internal set { this.SetValue(additionalContentPropertyKey, value); }
    }

    /// <summary>
    /// Gets whether additional content is displayed below the menu item itself.
    /// </summary>
    /// <value>
    /// <see langword="true"/> if additional content is displayed below the menu item itself; otherwise, <see langword="false"/>.
    /// </value>
    public bool IsAdditionalContentBelow {
      get { return (bool)this.GetValue(IsAdditionalContentBelowProperty); }
      internal set { this.SetValue(isAdditionalContentBelowPropertyKey, value); }
    }

    /// <summary>
    /// Determines if the specified item is (or is eligible to be) its own container.
    /// </summary>
    /// <param name="item">The item to check.</param>
    /// <returns>
    /// <see langword="true"/> if the item is (or is eligible to be) its own container; otherwise, <see langword="false"/>.
    /// </returns>
    protected override bool IsItemItsOwnContainerOverride(object item) {
      return true;
    }

    /// <summary>
    /// Raises the Opened event.
    /// </summary>
    /// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
    protected override void OnOpened(RoutedEventArgs e) {
      base.OnOpened(e);

      MiniToolBarService.Show(this);
    }

    /// <summary>
    /// Gets/sets a MiniToolBar that is displayed along with the context menu when it opens.
    /// </summary>
    public MiniToolBar MiniToolBar {
      get { return (MiniToolBar)this.GetValue(MiniToolBarProperty); }
      set { this.SetValue(MiniToolBarProperty, value); }
    }
  }
}
