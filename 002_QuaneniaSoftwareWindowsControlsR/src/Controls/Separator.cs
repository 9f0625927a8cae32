namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {
  using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
  using System.Windows;
  using System.Windows.Controls;
  using System.ComponentModel;
  using System.Windows.Data;
  using System.Diagnostics.CodeAnalysis;

  /// <summary>
  /// Represents a menu item that is used to separate other buttons on the ribbon.
  /// </summary>
  public class Separator : ControlBase {

    /// <summary>
    /// Initializes the <see cref="Separator"/> class.
    /// </summary>
    [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
    static Separator() {
      Separator.IsTabStopProperty.OverrideMetadata(typeof(Separator), new FrameworkPropertyMetadata(false));
      Separator.FocusableProperty.OverrideMetadata(typeof(Separator), new FrameworkPropertyMetadata(false));
      FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(Separator), new FrameworkPropertyMetadata(typeof(Separator)));
    }

    /// <summary>
    /// Initializes a new instance of the Separator class.
    /// </summary>
    public Separator() {
    }

    /// <summary>
    /// Initializes a new instance of the Separator class.
    /// </summary>
    /// <param name="label">The label content.</param>
    public Separator(string label) : this() {
      this.Label = label;
    }

    /// <summary>
    /// Handles control invalidation in response to a control context change.
    /// </summary>
    private void HandleControlInvalidationInResponseToControlContext() {
      if (!DesignerProperties.GetIsInDesignMode(this))
        return;

      switch (this.Context) {
        case ControlContext.None:
          Ribbon.SetPropertyValue(this, Separator.StyleProperty, (Style)this.FindResource(new ComponentResourceKey(typeof(Ribbon), (this.VariantSize == Controls.VariantSize.Large ? "ButtonGroupSeparatorStyle" : "ButtonGroupSeparatorStyle"))));
          break;
        case ControlContext.MenuItem:
          Ribbon.SetPropertyValue(this, Separator.StyleProperty, (Style)this.FindResource(new ComponentResourceKey(typeof(Ribbon), (this.VariantSize == Controls.VariantSize.Large ? "MenuItemGroupSeparatorStyle" : "MenuItemGroupSeparatorStyle"))));
          break;
        default:
          if (this.VariantSize == VariantSize.Large)
            Ribbon.SetPropertyValue(this, Separator.StyleProperty, (Style)this.FindResource(new ComponentResourceKey(typeof(Ribbon), "LargeButtonGroupSeparatorStyle")));
          else
            BindingOperations.ClearBinding(this, Separator.StyleProperty);
          break;
      }
    }

    /// <summary>
    /// Gets whether the separator is the first item in a group.
    /// </summary>
    /// <returns>Whether the separator is the first item in a group.</returns>
    public bool IsFirstItem {
      get {
        var control = (this.Parent as ItemsControl);
        if ((control != null) && (control.Items.Count > 0)) {
          var item = control.ItemContainerGenerator.ItemFromContainer(this);
          if (item != null)
            return (control.Items[0] == this);
        }
        return false;
      }
    }

    /// <summary>
    /// Called when the value of the <see cref="ControlBase.Context"/> property changes.
    /// </summary>
    /// <param name="oldContext">The old value of the property.</param>
    /// <param name="newContext">The new value of the property.</param>
    protected override void OnContextChanged(ControlContext oldContext, ControlContext newContext) {
      base.OnContextChanged(oldContext, newContext);
      this.HandleControlInvalidationInResponseToControlContext();
    }

    /// <summary>
    /// Returns class-specific Automation Peer for the <see cref="Separator"/> class.
    /// </summary>
    /// <returns>
    /// A class-specific <see cref="System.Windows.Automation.Peers.AutomationPeer" />.
    /// </returns>
    protected override System.Windows.Automation.Peers.AutomationPeer OnCreateAutomationPeer() {
      return new Automation.Peers.RibbonControlAutomationPeer(this, System.Windows.Automation.Peers.AutomationControlType.Separator);
    }

    /// <summary>
    /// Raises the <see cref="ScreenTip.Opening"/> event.
    /// </summary>
    /// <param name="e">The <see cref="RoutedEventArgs"/> that contains event data.</param>
    protected override void OnScreenTipOpening(RoutedEventArgs e) {
      e.Handled = true;
    }

    /// <summary>
    /// Called when the value of the <see cref="ControlBase.VariantSize"/> property changes.
    /// </summary>
    /// <param name="oldVariantSize">The old value of the property.</param>
    /// <param name="newVariantSize">The new value of the property.</param>
    protected override void OnVariantSizeChanged(VariantSize oldVariantSize, VariantSize newVariantSize) {
      base.OnVariantSizeChanged(oldVariantSize, newVariantSize);
      this.HandleControlInvalidationInResponseToControlContext();
    }
  }
}
