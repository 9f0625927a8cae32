/*
 * Shows ribbon screen tips from mouse and keyboard input that other code feeds into
 * ProcessMouseMove, ProcessKeyDown, ResetScreenTip and HideScreenTip on the lazily created shared
 * instance. To pick a target, the service raises a bubbling query event from the element under the
 * mouse. The class handlers let the first element on the route that has tip content claim it, or
 * cancel the query when the element is already tracked. A new target starts a 900 ms timer, then
 * OpenScreenTip builds a ScreenTip popup from the attached properties and keeps it open for up to
 * 20000 ms. Closing starts a 100 ms window in which the next target opens at once; the tracked
 * elements are held through weak references.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Threading;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.Input;
using QuaneniaSoftware.Windows.Media;
using WinPoint = System.Windows.Point;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.UI
{
	/// <summary>
	/// Provides the attached properties and the service that display screen tips for ribbon elements.
	/// </summary>
	public partial class ScreenTipService
	{
		//============================================================
		// Service-Wide Static Members
		//============================================================

		internal const int cStaticDelayBeforeChangingPopups = 100;
		/// <summary>
		/// Hover delay in milliseconds before a tip opens. The 100 ms constant above is the window
		/// after a close during which the next tip opens with no delay.
		/// </summary>
		internal const int cStaticDelayBeforeOpeningScreenTip = 900;
		/// <summary>
		/// Milliseconds an opened tip stays up before OnScreenTipTimer_TickClose hides it.
		/// </summary>
		internal const int cStaticLengthOfScreenTip = 20000;

		/// <summary>
		/// The popup now shown, or null. OpenScreenTip sets it and CloseScreenTip clears it.
		/// </summary>
		private ScreenTip screenTip;
		/// <summary>
		/// Weak references let the tracked elements be collected; the matching properties unwrap
		/// them and drop dead references.
		/// </summary>
		private WeakReference lastCheckedReference;
		private WeakReference lastMouseDirectlyOverReference;
		private WeakReference lastMouseOverWithScreenTipReference;
		/// <summary>
		/// Set when an open tip is closed, and cleared when the 100 ms timer started by that close
		/// is stopped or replaced. While it is set, UpdateScreenTipTarget opens the next tip
		/// immediately.
		/// </summary>
		private bool wasScreenTipJustDismissed;
		/// <summary>
		/// Only one timer is pending at a time, because the ScreenTipTimer setter stops the
		/// previous one.
		/// </summary>
		private DispatcherTimer screenTipTimer;
		private static ScreenTipService current;

		/// <summary>
		/// Bubbles from the element under the mouse so that an ancestor can claim the tip when a
		/// child has no tip content.
		/// </summary>
		internal static readonly RoutedEvent ScreenTipTargetQueryEvent = EventManager.RegisterRoutedEvent( "ScreenTipTargetQuery", RoutingStrategy.Bubble, typeof( ScreenTipTargetQueryEventHandler ), typeof( ScreenTipService ) );
		/// <summary>Identifies the <see cref="ScreenTipClosingEvent"/> routed event.</summary>
		public static readonly RoutedEvent ScreenTipClosingEvent = EventManager.RegisterRoutedEvent( "ScreenTipClosing", RoutingStrategy.Direct, typeof( RoutedEventHandler ), typeof( ScreenTipService ) );
		/// <summary>Identifies the <see cref="ScreenTipOpeningEvent"/> routed event.</summary>
		public static readonly RoutedEvent ScreenTipOpeningEvent = EventManager.RegisterRoutedEvent( "ScreenTipOpening", RoutingStrategy.Direct, typeof( RoutedEventHandler ), typeof( ScreenTipService ) );
		/// <summary>Identifies the <see cref="CanDeriveKeyboardShortcutFromCommandProperty"/> dependency property.</summary>
		public static readonly DependencyProperty CanDeriveKeyboardShortcutFromCommandProperty = DependencyProperty.RegisterAttached( "CanDeriveKeyboardShortcutFromCommand", typeof( bool ), typeof( ScreenTipService ), new FrameworkPropertyMetadata( true ) );
		/// <summary>Identifies the <see cref="ScreenTipDescriptionProperty"/> dependency property.</summary>
		public static readonly DependencyProperty ScreenTipDescriptionProperty = DependencyProperty.RegisterAttached( "ScreenTipDescription", typeof( object ), typeof( ScreenTipService ), new FrameworkPropertyMetadata( null, null, new CoerceValueCallback( GetScreenTipDescription ) ) );
		/// <summary>Identifies the <see cref="ScreenTipFooterProperty"/> dependency property.</summary>
		public static readonly DependencyProperty ScreenTipFooterProperty = DependencyProperty.RegisterAttached( "ScreenTipFooter", typeof( object ), typeof( ScreenTipService ), new FrameworkPropertyMetadata( null, null, new CoerceValueCallback( GetScreenTipFooter ) ) );
		/// <summary>Identifies the <see cref="ScreenTipHeaderProperty"/> dependency property.</summary>
		public static readonly DependencyProperty ScreenTipHeaderProperty = DependencyProperty.RegisterAttached( "ScreenTipHeader", typeof( object ), typeof( ScreenTipService ), new FrameworkPropertyMetadata( null, null, new CoerceValueCallback( GetScreenTipHeader ) ) );
		/// <summary>Identifies the <see cref="ScreenTipHelpUriProperty"/> dependency property.</summary>
		public static readonly DependencyProperty ScreenTipHelpUriProperty = DependencyProperty.RegisterAttached( "ScreenTipHelpUri", typeof( Uri ), typeof( ScreenTipService ), new FrameworkPropertyMetadata( null, null, new CoerceValueCallback( GetScreenTipHelpUri ) ) );
		/// <summary>Identifies the <see cref="ScreenTipImageSourceProperty"/> dependency property.</summary>
		public static readonly DependencyProperty ScreenTipImageSourceProperty = DependencyProperty.RegisterAttached( "ScreenTipImageSource", typeof( ImageSource ), typeof( ScreenTipService ), new FrameworkPropertyMetadata( null, null, new CoerceValueCallback( GetScreenTipImageSource ) ) );
		/// <summary>Identifies the <see cref="ScreenTipIsEnabledProperty"/> dependency property.</summary>
		public static readonly DependencyProperty ScreenTipIsEnabledProperty = DependencyProperty.RegisterAttached( "ScreenTipIsEnabled", typeof( bool ), typeof( ScreenTipService ), new FrameworkPropertyMetadata( true ) );

		/// <summary>
		/// Initializes the <see cref="ScreenTipService"/> type.
		/// </summary>
		[SuppressMessage( "Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline" )]
		static ScreenTipService()
		{
			// Class handlers on both base types give every element on the route a chance to claim
			// or cancel the query.
			EventManager.RegisterClassHandler( typeof( UIElement ), ScreenTipTargetQueryEvent, new ScreenTipTargetQueryEventHandler( ScreenTipService.OnScreenTipTargetQuery ) );
			EventManager.RegisterClassHandler( typeof( ContentElement ), ScreenTipTargetQueryEvent, new ScreenTipTargetQueryEventHandler( ScreenTipService.OnScreenTipTargetQuery ) );

			PopupControlService.EnsureRegistered();
		}

		/// <summary>
		/// Coerce callback for the description. An explicit non-null value wins. Otherwise, if the
		/// element is an IScreenTipCommandSource whose Command has a registered UI provider, the
		/// provider's description is used instead. If neither holds, the null passes through.
		/// </summary>
		private static object GetScreenTipDescription( DependencyObject obj, object value )
		{
			if ( value != null )
				return value;

			IScreenTipCommandSource element = obj as IScreenTipCommandSource;
			if ( element != null && element.Command != null )
			{
				IRibbonCommandUIProvider provider = RibbonCommandUIManager.GetProvider( element.Command );
				if ( provider != null )
					return provider.ScreenTipDescription;
			}

			return value;
		}

		/// <summary>
		/// The same fallback as the description, applied to the footer.
		/// </summary>
		private static object GetScreenTipFooter( DependencyObject obj, object value )
		{
			if ( value != null )
				return value;

			IScreenTipCommandSource element = obj as IScreenTipCommandSource;
			if ( ( element != null ) && ( element.Command != null ) )
			{
				IRibbonCommandUIProvider provider = RibbonCommandUIManager.GetProvider( element.Command );
				if ( provider != null )
				{
					return provider.ScreenTipFooter;
				}
			}
			return value;
		}

		/// <summary>
		/// The same fallback, applied to the header. CreateScreenTip later falls back further to
		/// the label.
		/// </summary>
		private static object GetScreenTipHeader( DependencyObject obj, object value )
		{
			if ( value != null )
				return value;

			IScreenTipCommandSource element = obj as IScreenTipCommandSource;
			if ( ( element != null ) && ( element.Command != null ) )
			{
				IRibbonCommandUIProvider provider = RibbonCommandUIManager.GetProvider( element.Command );
				if ( provider != null )
				{
					return provider.ScreenTipHeader;
				}
			}
			return value;
		}

		/// <summary>
		/// The same fallback, applied to the help URI.
		/// </summary>
		private static object GetScreenTipHelpUri( DependencyObject obj, object value )
		{
			if ( value != null )
				return value;

			IScreenTipCommandSource element = obj as IScreenTipCommandSource;
			if ( ( element != null ) && ( element.Command != null ) )
			{
				IRibbonCommandUIProvider provider = RibbonCommandUIManager.GetProvider( element.Command );
				if ( provider != null )
				{
					return provider.ScreenTipHelpUri;
				}
			}
			return value;
		}

		/// <summary>
		/// The same fallback, applied to the image source.
		/// </summary>
		private static object GetScreenTipImageSource( DependencyObject obj, object value )
		{
			if ( value != null )
				return value;

			IScreenTipCommandSource element = obj as IScreenTipCommandSource;
			if ( element != null && element.Command != null )
			{
				IRibbonCommandUIProvider provider = RibbonCommandUIManager.GetProvider( element.Command );
				if ( provider != null )
					return provider.ScreenTipImageSource;
			}

			return value;
		}

		/// <summary>
		/// Creates a screen tip if needed to show the screen tip for the specified element.
		/// </summary>
		/// <param name="obj">The element used to define the screen tip.</param>
		/// <returns>The screen tip created.</returns>
		internal static ScreenTip CreateScreenTip( DependencyObject obj )
		{
			// Placement is set only when the element belongs to a Group, found first through its
			// owning popup control and then through its visual ancestors.
			ScreenTip toolTip = new ScreenTip();
			Group item = PopupControlService.GetOwningPopupControl( obj ) as Group;
			if ( item == null )
				item = ( Group ) VisualTreeHelperExtended.GetCurrentOrAncestor( obj, typeof( Group ) );
			if ( item != null )
			{
				// The tip is anchored to the Group ancestor in the visual tree. When there is
				// none, for example when the Group came from an owning popup, the visual root is
				// used.
				UIElement uiElement = ( UIElement ) VisualTreeHelperExtended.GetCurrentOrAncestor( obj, typeof( Group ) );
				if ( uiElement == null )
					uiElement = VisualTreeHelperExtended.GetRoot( obj ) as UIElement;
				if ( uiElement != null )
				{
					// The element's bounds are converted into the anchor's coordinates, and only
					// their left edge is kept. Example: an element at x=40 in a 200x90 group gives
					// the rectangle (40,0,200,90), so with Bottom placement the tip hangs below
					// the whole group, starting at the element's left edge.
					UIElement uiElement2 = ( UIElement ) VisualTreeHelperExtended.GetCurrentOrAncestor( obj, typeof( UIElement ) );
					Rect rect = new Rect( new WinPoint( 0, 0 ), uiElement2.RenderSize );
					GeneralTransform transform = uiElement2.TransformToAncestor( uiElement );
					rect = transform.TransformBounds( rect );
					toolTip.Placement = PlacementMode.Bottom;
					toolTip.PlacementRectangle = new Rect( new WinPoint( rect.Left, 0 ), uiElement.RenderSize );
					toolTip.PlacementTarget = uiElement;
					// The tip sits flush below the anchor while the group's popup is open, and 5
					// units lower otherwise.
					toolTip.VerticalOffset = item.IsPopupOpen ? 0 : 5;
				}
			}

			// Reading through the public getters returns the coerced values, so the command
			// provider fallbacks apply here.
			toolTip.Description = GetScreenTipDescription( obj );
			toolTip.Footer = GetScreenTipFooter( obj );
			toolTip.Header = GetScreenTipHeader( obj );
			toolTip.HelpUri = GetScreenTipHelpUri( obj );
			toolTip.ImageSource = GetScreenTipImageSource( obj );
			toolTip.KeyboardShortcut = GetKeyboardShortcut( obj );
			toolTip.OwnerElement = obj as UIElement;
			// An element with no header still gets a titled tip from its ribbon label.
			if ( toolTip.Header == null )
				toolTip.Header = obj.GetValue( RibbonControlService.LabelProperty );
			// With no header, image, description or footer there is nothing to show. A shortcut or
			// help URI alone doesn't count, and null tells OpenScreenTip to show nothing.
			if ( ( ( toolTip.Header == null ) && ( toolTip.ImageSource == null ) ) && ( ( toolTip.Description == null ) && ( toolTip.Footer == null ) ) )
				return null;
			// Elements outside any Group are anchored to their nearest UIElement with the default
			// placement.
			if ( toolTip.PlacementTarget == null )
				toolTip.PlacementTarget = ( UIElement ) VisualTreeHelperExtended.GetCurrentOrAncestor( obj, typeof( UIElement ) );
			// Caps the width at the primary screen width. This is skipped when the app is browser
			// hosted.
			if ( !BrowserInteropHelper.IsBrowserHosted )
				toolTip.MaxWidth = SystemParameters.PrimaryScreenWidth;
			return toolTip;
		}

		/// <summary>
		/// Gets the current service.
		/// </summary>
		/// <value>The current service.</value>
		internal static ScreenTipService Current
		{
			// Created on first access and then shared by all static entry points.
			get { if ( current == null ) current = new ScreenTipService(); return current; }
		}

		/// <summary>
		/// Walks up from a content element through content parents, falling back to
		/// FrameworkContentElement.Parent, until a Visual is found. It returns null when the chain
		/// runs out or reaches an object that is neither a Visual nor a ContentElement.
		/// </summary>
		private static Visual GetVisualAncestor( ContentElement element )
		{
			Visual visual = null;
			DependencyObject parent = element;
			while ( parent != null )
			{
				visual = parent as Visual;
				if ( visual != null )
					return visual;
				element = parent as ContentElement;
				if ( element == null )
					return visual;
				parent = ContentOperations.GetParent( element );
				if ( parent == null )
				{
					FrameworkContentElement frameworkContentElement = element as FrameworkContentElement;
					if ( frameworkContentElement != null )
						parent = frameworkContentElement.Parent;
				}
			}
			return visual;
		}

		/// <summary>
		/// Gets the scren tip's keyboard shortcut associated with the specified object.
		/// </summary>
		/// <param name="obj">The object to get an associated screen tip for.</param>
		/// <returns>The associated screen tip shortcut.</returns>
		internal static string GetKeyboardShortcut( DependencyObject obj )
		{
			// Returns null when the object is not a command source, when the attached flag forbids
			// deriving a shortcut, or when the command is not a RoutedCommand.
			ICommandSource source = obj as ICommandSource;
			if ( source == null )
				return null;
			if ( !GetCanDeriveKeyboardShortcutFromCommand( obj ) )
				return null;

			RoutedCommand command = source.Command as RoutedCommand;
			if ( command == null )
				return null;

			// Only the first KeyGesture counts, shown in the current culture; other gesture kinds
			// such as mouse gestures are skipped.
			foreach ( InputGesture current in command.InputGestures )
			{
				KeyGesture gesture = current as KeyGesture;
				if ( gesture == null )
					continue;
				return gesture.GetDisplayStringForCulture( CultureInfo.CurrentCulture );
			}

			return null;
		}

		/// <summary>
		/// Gets a value indicating whether a screen tip should be shown for the element.
		/// </summary>
		/// <param name="obj">The element to target.</param>
		/// <returns>
		/// <see langword="true" /> if the screen tip is defined; otherwise, <see langword="false" />.
		/// </returns>
		internal static bool HasScreenTipContent( DependencyObject obj )
		{
			// True as soon as any of the header, image, description or footer (all coerced) is
			// non-null. The label fallback is added separately in CanShowScreenTip.
			if ( GetScreenTipHeader( obj ) == null )
			{
				if ( GetScreenTipImageSource( obj ) == null )
				{
					if ( GetScreenTipDescription( obj ) == null )
					{
						if ( GetScreenTipFooter( obj ) == null )
							return false;
						return true;
					}
					return true;
				}
				return true;
			}
			return true;
		}

		private void UpdateScreenTipTarget( DependencyObject element )
		{
			// Keeps the element under the mouse, because QueryScreenTipTarget may replace element
			// with the claimed ancestor or with null.
			DependencyObject potentialTarget = element;
			// Context menus and mini toolbars never show tips. A query that nobody on the route
			// claims or cancels also closes the current tip.
			if ( IsInContextMenu( element ) || MiniToolBarService.IsInMiniToolBar( element, false ) || !QueryScreenTipTarget( ref element ) )
			{
				this.CloseScreenTip( true );
				this.LastMouseOverWithScreenTip = null;
				return;
			}

			// A null element means the query was cancelled by an element already tracked, such as
			// the current target, the tip itself or an element with an open popup.
			if ( element == null )
			{
				if ( this.LastMouseOverWithScreenTip == null )
					return;

				// The tip stays open only while the mouse is inside the current target's visual
				// subtree. Walking up from the original element finds that target; if the walk
				// ends first, the tip closes.
				while ( potentialTarget != null )
				{
					if ( potentialTarget == this.LastMouseOverWithScreenTip )
						return;

					// Content elements have no visual parent to follow, so the walk stops and the
					// tip closes.
					if ( !VisualTreeHelperExtended.IsVisual( potentialTarget ) )
					{
						potentialTarget = null;
					}
					else
					{
						potentialTarget = VisualTreeHelper.GetParent( potentialTarget );
					}
				}

				this.CloseScreenTip( true );
				this.LastMouseOverWithScreenTip = null;
				return;
			}

			// Switching targets closes the old tip. If it was open, this sets the just-dismissed
			// flag and starts the 100 ms timer.
			if ( this.LastMouseOverWithScreenTip != null )
				this.CloseScreenTip( true );

			this.LastChecked = potentialTarget;
			this.LastMouseOverWithScreenTip = element;
			// The flag must be read before StopScreenTipTimer, which clears it when the 100 ms
			// timer is still pending. Example: moving straight from one open tip to another finds
			// the flag true and opens the new tip without the 900 ms wait.
			bool wasJustDismissed = this.wasScreenTipJustDismissed;
			this.StopScreenTipTimer();
			if ( !wasJustDismissed )
			{
				this.ScreenTipTimer = new DispatcherTimer( DispatcherPriority.Normal );
				this.ScreenTipTimer.Interval = TimeSpan.FromMilliseconds( cStaticDelayBeforeOpeningScreenTip );
				this.ScreenTipTimer.Tag = true;
				this.ScreenTipTimer.Tick += new EventHandler( this.OnScreenTipTimer_TickStart );
				this.ScreenTipTimer.Start();
			}
			else
			{
				this.wasScreenTipJustDismissed = false;
				this.OpenScreenTip();
			}
		}

		/// <summary>
		/// True when the object or any of its ancestors is a ContextMenu.
		/// </summary>
		private static bool IsInContextMenu( DependencyObject obj )
		{
			return ( ( obj != null ) && ( VisualTreeHelperExtended.GetCurrentOrAncestor( obj, typeof( System.Windows.Controls.ContextMenu ) ) != null ) );
		}

		/// <summary>
		/// Each weak-reference property drops its reference once the target has been collected. The
		/// setter reuses the WeakReference it already has.
		/// </summary>
		private DependencyObject LastChecked
		{
			get
			{
				if ( lastCheckedReference == null )
					return null;
				DependencyObject target = ( DependencyObject ) lastCheckedReference.Target;
				if ( target == null )
					lastCheckedReference = null;
				return target;
			}
			set
			{
				if ( value == null )
				{
					lastCheckedReference = null;
				}
				else if ( lastCheckedReference == null )
				{
					lastCheckedReference = new WeakReference( value );
				}
				else
				{
					lastCheckedReference.Target = value;
				}
			}
		}

		private IInputElement LastMouseDirectlyOver
		{
			get
			{
				if ( lastMouseDirectlyOverReference == null )
					return null;
				IInputElement target = ( IInputElement ) lastMouseDirectlyOverReference.Target;
				if ( target == null )
					lastMouseDirectlyOverReference = null;
				return target;
			}
			set
			{
				if ( value == null )
				{
					lastMouseDirectlyOverReference = null;
				}
				else if ( lastMouseDirectlyOverReference == null )
				{
					lastMouseDirectlyOverReference = new WeakReference( value );
				}
				else
				{
					lastMouseDirectlyOverReference.Target = value;
				}
			}
		}

		private DependencyObject LastMouseOverWithScreenTip
		{
			get
			{
				if ( lastMouseOverWithScreenTipReference == null )
					return null;
				DependencyObject target = ( DependencyObject ) lastMouseOverWithScreenTipReference.Target;
				if ( target == null )
					lastMouseOverWithScreenTipReference = null;
				return target;
			}
			// Moves the MouseLeave subscription from the old target to the new one, so leaving the
			// tracked element closes the tip. Setting null only unsubscribes; a collected old
			// target cannot be unsubscribed and is skipped.
			set
			{
				if ( ( lastMouseOverWithScreenTipReference != null ) && lastMouseOverWithScreenTipReference.IsAlive )
				{
					IInputElement oldElement = lastMouseOverWithScreenTipReference.Target as IInputElement;
					if ( oldElement != null )
						oldElement.MouseLeave -= new MouseEventHandler( this.OnMouseLeave );
				}
				if ( value != null )
				{
					if ( lastMouseOverWithScreenTipReference == null )
						lastMouseOverWithScreenTipReference = new WeakReference( value );
					else
						lastMouseOverWithScreenTipReference.Target = value;
				}
				else
				{
					lastMouseOverWithScreenTipReference = null;
				}
				if ( ( lastMouseOverWithScreenTipReference != null ) && lastMouseOverWithScreenTipReference.IsAlive )
				{
					IInputElement newElement = lastMouseOverWithScreenTipReference.Target as IInputElement;
					if ( newElement != null )
						newElement.MouseLeave += new MouseEventHandler( this.OnMouseLeave );
				}
			}
		}

		/// <summary>
		/// Has three outcomes: true with obj replaced by the claiming element; true with obj set to
		/// null when the query was cancelled; false when obj is not an input element or nobody on
		/// the route answered.
		/// </summary>
		private static bool QueryScreenTipTarget( ref DependencyObject obj )
		{
			var element = obj as IInputElement;
			if ( element == null )
				return false;

			ScreenTipService.ScreenTipTargetQueryEventArgs ea = new ScreenTipService.ScreenTipTargetQueryEventArgs();
			element.RaiseEvent( ea );
			if ( ea.Target != null )
			{
				obj = ea.Target;
				return true;
			}
			if ( ea.IsCanceled )
			{
				obj = null;
				return true;
			}

			return false;
		}

		/// <summary>
		/// Handled stops the later class handlers, so the first element on the bubbling route that
		/// answers decides. An element with no tip content leaves the event alone and lets it
		/// bubble to its parent.
		/// </summary>
		private static void OnScreenTipTargetQuery( object sender, ScreenTipService.ScreenTipTargetQueryEventArgs e )
		{
			if ( e.Target != null )
				return;

			DependencyObject element = sender as DependencyObject;
			if ( element == null )
				return;

			// A tracked element cancels the query instead of claiming it, so moving within the
			// current target or its tip keeps the existing state.
			if ( Current.IsTrackedElement( element ) )
			{
				e.Handled = true;
				e.IsCanceled = true;
			}
			else if ( CanShowScreenTip( element ) )
			{
				e.Target = element;
				e.Handled = true;
			}
		}

		/// <summary>
		/// Ends the 100 ms window after a close; StopScreenTipTimer clears the just-dismissed flag.
		/// </summary>
		private void OnScreenTipTimer_TickEnd( object sender, EventArgs e )
		{
			this.StopScreenTipTimer();
		}

		/// <summary>
		/// Subscribed only on the current target through the LastMouseOverWithScreenTip setter.
		/// </summary>
		private void OnMouseLeave( object sender, MouseEventArgs e )
		{
			this.CloseScreenTip( true );
		}

		/// <summary>
		/// Nothing happens until the element directly under the mouse changes, and re-entering the
		/// current target is ignored.
		/// </summary>
		private void OnMouseMove( IInputElement element )
		{
			if ( element == LastMouseDirectlyOver )
				return;

			LastMouseDirectlyOver = element;
			if ( element == LastMouseOverWithScreenTip )
				return;

			UpdateScreenTipTarget( element as DependencyObject );
		}

		/// <summary>
		/// The automatic close keeps LastChecked, so continued hovering over the same element is
		/// treated as tracked and the tip is not reopened.
		/// </summary>
		private void OnScreenTipTimer_TickClose( object sender, EventArgs e )
		{
			this.CloseScreenTip( false );
		}

		private void OnScreenTipTimer_TickStart( object sender, EventArgs e )
		{
			this.OpenScreenTip();
		}

		/// <summary>
		/// Any key except F1 closes the tip and forgets the last checked element.
		/// </summary>
		internal void ProcessKeyDown( KeyEventArgs e )
		{
			if ( e.Key != Key.F1 )
				this.CloseScreenTip( true );
		}

		internal void ResetScreenTip()
		{
			this.CloseScreenTip( true );
		}

		/// <summary>
		/// Starts from the element Mouse reports as directly over, then hit-tests at the mouse
		/// position to find a deeper visual. That visual is used when it is an input element, and
		/// the position is recomputed in its coordinates.
		/// </summary>
		internal void ProcessMouseMove( MouseEventArgs e )
		{
			var current = Mouse.PrimaryDevice.DirectlyOver;
			WinPoint position = e.GetPosition( current );
			var visual = current as Visual;
			if ( visual != null )
			{
				HitTestResult hitTestResult = VisualTreeHelper.HitTest( visual, position );
				if ( hitTestResult != null )
				{
					visual = hitTestResult.VisualHit as Visual;
					if ( ( visual != null ) && ( visual != current ) )
					{
						var hitElement = visual as IInputElement;
						if ( hitElement != null )
							current = hitElement;
						position = e.GetPosition( current );
					}
				}
			}
			var element = current as UIElement;
			if ( element != null )
			{
				// Positions outside the element's render bounds are ignored. Example: (-1, 5)
				// relative to a 40x20 element does nothing.
				if ( !( position.X >= 0 && position.X < element.RenderSize.Width && position.Y >= 0 && position.Y < element.RenderSize.Height ) )
				{
					return;
				}
			}
			this.OnMouseMove( current );
		}

		/// <summary>
		/// Unlike ResetScreenTip, this keeps LastChecked.
		/// </summary>
		internal void HideScreenTip()
		{
			this.CloseScreenTip( false );
		}

		/// <summary>
		/// Returns early, with the target kept, when there is no target or no tip. The closing
		/// event is raised only if the tip was open. The finally block still hides the tip and
		/// starts the grace timer when a handler throws.
		/// </summary>
		private void CloseScreenTip( bool resetLastChecked )
		{
			this.StopScreenTipTimer();
			if ( resetLastChecked )
				this.LastChecked = null;

			var e = this.LastMouseOverWithScreenTip;
			if ( ( e == null ) || ( screenTip == null ) )
				return;

			bool isOpenOld = screenTip.IsOpen;
			try
			{
				if ( isOpenOld )
				{
					IInputElement target = e as IInputElement;
					if ( target != null )
						target.RaiseEvent( new RoutedEventArgs( ScreenTipClosingEvent, this ) );
				}
			}
			finally
			{
				if ( isOpenOld )
				{
					screenTip.IsOpen = false;
					// The flag survives the ScreenTipTimer setter on the next line, because the
					// timer was already nulled at the top of this method, so the setter's
					// StopScreenTipTimer finds nothing to stop.
					this.wasScreenTipJustDismissed = true;
					this.ScreenTipTimer = new DispatcherTimer( DispatcherPriority.Normal );
					this.ScreenTipTimer.Interval = TimeSpan.FromMilliseconds( cStaticDelayBeforeChangingPopups );
					this.ScreenTipTimer.Tick += new EventHandler( this.OnScreenTipTimer_TickEnd );
					this.ScreenTipTimer.Start();
				}
				screenTip = null;
			}
		}

		/// <summary>
		/// Raises the opening event on the target, or on its templated parent Group when a Button
		/// shares that Group's command. A handler that marks the event handled suppresses the tip.
		/// </summary>
		private void OpenScreenTip()
		{
			this.StopScreenTipTimer();
			DependencyObject lastDetectedScreenTipSeed = this.LastMouseOverWithScreenTip;
			if ( lastDetectedScreenTipSeed == null )
				return;

			bool isScreenTipAllowed = true;
			var treeNode = lastDetectedScreenTipSeed as IInputElement;
			if ( treeNode != null )
			{
				System.Windows.Controls.Button element = treeNode as System.Windows.Controls.Button;
				if ( ( element != null ) && ( element.Command != null ) )
				{
					Group flyout = element.TemplatedParent as Group;
					if ( ( flyout != null ) && ( flyout.Command == element.Command ) )
						treeNode = flyout;
				}

				var e = new RoutedEventArgs( ScreenTipOpeningEvent, this );
				treeNode.RaiseEvent( e );
				isScreenTipAllowed = !e.Handled;
			}
			if ( !isScreenTipAllowed )
				return;

			// CreateScreenTip returns null when there is no content. The field then stays null,
			// and no close timer is started.
			screenTip = CreateScreenTip( lastDetectedScreenTipSeed );
			if ( screenTip == null )
				return;

			screenTip.IsOpen = true;
			this.ScreenTipTimer = new DispatcherTimer( DispatcherPriority.Normal );
			this.ScreenTipTimer.Interval = TimeSpan.FromMilliseconds( cStaticLengthOfScreenTip );
			this.ScreenTipTimer.Tick += new EventHandler( this.OnScreenTipTimer_TickClose );
			this.ScreenTipTimer.Start();
		}

		/// <summary>
		/// Clearing the flag here means any stopped or replaced timer also ends the just-dismissed
		/// window.
		/// </summary>
		private void StopScreenTipTimer()
		{
			if ( screenTipTimer != null )
			{
				screenTipTimer.Stop();
				screenTipTimer = null;
				this.wasScreenTipJustDismissed = false;
			}
		}

		private static bool CanShowScreenTip( DependencyObject obj )
		{
			// Needs the attached enabled flag plus either tip content or a ribbon label, matching
			// the header fallback in CreateScreenTip.
			return ( obj != null ) && GetScreenTipIsEnabled( obj ) && ( ScreenTipService.HasScreenTipContent( obj ) || ( obj.GetValue( RibbonControlService.LabelProperty ) != null ) );
		}

		private DispatcherTimer ScreenTipTimer
		{
			get => this.screenTipTimer;
			// Stops the previous timer first, so an old Tick handler cannot fire after its
			// replacement.
			set
			{
				StopScreenTipTimer();
				screenTipTimer = value;
			}
		}

		/// <summary>
		/// An element counts as tracked when it is the last checked element, the current target,
		/// the tip itself, inside the tip, or has a popup open.
		/// </summary>
		internal bool IsTrackedElement( DependencyObject obj )
		{
			if ( LastChecked == obj )
				return true;
			if ( LastMouseOverWithScreenTip == obj )
				return true;
			if ( screenTip == obj )
				return true;
			if ( IsInScreenTip( obj ) )
				return true;
			// Any value other than a boxed false counts as an open popup.
			return !false.Equals( obj.GetValue( PopupControlService.IsPopupOpenProperty ) );
		}

		/// <summary>
		/// Content elements are mapped to their nearest Visual ancestor before the descendant test
		/// against the open tip.
		/// </summary>
		private bool IsInScreenTip( DependencyObject obj )
		{
			if ( screenTip == null )
				return false;

			Visual visual = obj as Visual;
			if ( visual == null )
			{
				ContentElement c = obj as ContentElement;
				if ( c != null )
					visual = GetVisualAncestor( c );
			}
			if ( visual != null )
				return visual.IsDescendantOf( screenTip );
			return false;
		}

		/// <summary>
		/// Returns a value indicating whether the screen tip's keyboard shortcut may be derived from the command of the specified object.
		/// </summary>
		/// <param name="obj">The object to examine.</param>
		/// <returns><see langword="true" /> if the keyboard shortcut may be derived from the command; otherwise, <see langword="false" />.</returns>
		public static bool GetCanDeriveKeyboardShortcutFromCommand( DependencyObject obj )
		{
			// Each public accessor throws ArgumentNullException for a null object. The getters
			// return the coerced value.
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			return ( bool ) obj.GetValue( CanDeriveKeyboardShortcutFromCommandProperty );
		}
		public static void SetCanDeriveKeyboardShortcutFromCommand( DependencyObject obj, bool value )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			obj.SetValue( CanDeriveKeyboardShortcutFromCommandProperty, value );
		}

		/// <summary>
		/// Gets the current screen tip.
		/// </summary>
		/// <value>The current screen tip.</value>
		public static ScreenTip CurrentScreenTip
		{
			// Null when no tip is showing. Reading it creates the shared service if needed.
			get => Current.screenTip;
		}

		/// <summary>
		/// Returns a screen tip description associated with the specified object.
		/// </summary>
		/// <param name="obj">The object to get an associated screen tip from.</param>
		/// <returns>The associated screen tip description.</returns>
		public static object GetScreenTipDescription( DependencyObject obj )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			return obj.GetValue( ScreenTipDescriptionProperty );
		}

		public static void SetScreenTipDescription( DependencyObject obj, object value )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			obj.SetValue( ScreenTipDescriptionProperty, value );
		}

		/// <summary>
		/// Returns a screen tip footer associated with the specified object.
		/// </summary>
		/// <param name="obj">The object to get an associated screen tip from.</param>
		/// <returns>The associated screen tip footer.</returns>
		public static object GetScreenTipFooter( DependencyObject obj )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			return obj.GetValue( ScreenTipFooterProperty );
		}

		public static void SetScreenTipFooter( DependencyObject obj, object value )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			obj.SetValue( ScreenTipFooterProperty, value );
		}

		/// <summary>
		/// Returns a screen tip header associated with the specified object.
		/// </summary>
		/// <param name="obj">The object to get an associated screen tip from.</param>
		/// <returns>The associated screen tip header.</returns>
		public static object GetScreenTipHeader( DependencyObject obj )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			return obj.GetValue( ScreenTipHeaderProperty );
		}

		public static void SetScreenTipHeader( DependencyObject obj, object value )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			obj.SetValue( ScreenTipHeaderProperty, value );
		}

		/// <summary>
		/// Returns a screen tip help uri associated with the specified object.
		/// </summary>
		/// <param name="obj">The object to get an associated screen tip from.</param>
		/// <returns>The associated screen tip help uri.</returns>
		public static Uri GetScreenTipHelpUri( DependencyObject obj )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			return ( Uri ) obj.GetValue( ScreenTipHelpUriProperty );
		}

		public static void SetScreenTipHelpUri( DependencyObject obj, Uri value )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			obj.SetValue( ScreenTipHelpUriProperty, value );
		}

		/// <summary>
		/// Returns a screen tip image source associated with the specified object.
		/// </summary>
		/// <param name="obj">The object to get an associated screen tip from.</param>
		/// <returns>The associated screen tip image source.</returns>
		public static ImageSource GetScreenTipImageSource( DependencyObject obj )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			return ( ImageSource ) obj.GetValue( ScreenTipImageSourceProperty );
		}

		public static void SetScreenTipImageSource( DependencyObject obj, ImageSource value )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			obj.SetValue( ScreenTipImageSourceProperty, value );
		}

		/// <summary>
		/// Returns a value indicating whether the screen tip should be shown.
		/// </summary>
		/// <param name="obj">The object to target.</param>
		/// <returns><see langword="true" /> if the screen tip should be shown; otherwise, <see langword="false" />.</returns>
		public static bool GetScreenTipIsEnabled( DependencyObject obj )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			return ( bool ) obj.GetValue( ScreenTipIsEnabledProperty );
		}

		public static void SetScreenTipIsEnabled( DependencyObject obj, bool value )
		{
			if ( obj == null )
				throw new ArgumentNullException( "obj" );
			obj.SetValue( ScreenTipIsEnabledProperty, value );
		}

		internal delegate void ScreenTipTargetQueryEventHandler( object sender, ScreenTipService.ScreenTipTargetQueryEventArgs e );

		/// <summary>
		/// Carries the answer of the target query: Target is set by the claiming element, and
		/// IsCanceled is set when a tracked element stops the search.
		/// </summary>
		internal class ScreenTipTargetQueryEventArgs : RoutedEventArgs
		{
			private bool isCanceled;
			private DependencyObject target;

			public ScreenTipTargetQueryEventArgs()
				: base( ScreenTipService.ScreenTipTargetQueryEvent )
			{
			}

			/// <summary>
			/// Casting to the specific delegate lets the class handlers receive the typed arguments
			/// directly.
			/// </summary>
			protected override void InvokeEventHandler( Delegate genericHandler, object genericTarget )
			{
				( ( ScreenTipService.ScreenTipTargetQueryEventHandler ) genericHandler )( genericTarget, this );
			}

			public bool IsCanceled
			{
				get { return isCanceled; }
				set { isCanceled = value; }
			}

			public DependencyObject Target
			{
				get { return target; }
				set { target = value; }
			}
		}
	}
}
