namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {
	/// <summary>
	/// Represents a horizontal selector that scrolls when content doesn't fit.
	/// </summary>
	public partial class ScrollableHorizontalSelector : System.Windows.Controls.Primitives.Selector {
		
		// Fields
		private static readonly System.Windows.DependencyPropertyKey CanScrollLeftPropertyKey = System.Windows.DependencyProperty.RegisterReadOnly("CanScrollLeft", typeof(bool), typeof(ScrollableHorizontalSelector), new System.Windows.FrameworkPropertyMetadata(false));
		private static readonly System.Windows.DependencyPropertyKey CanScrollRightPropertyKey = System.Windows.DependencyProperty.RegisterReadOnly("CanScrollRight", typeof(bool), typeof(ScrollableHorizontalSelector), new System.Windows.FrameworkPropertyMetadata(false));
		private static readonly System.Windows.DependencyPropertyKey IsMinContentWidthPropertyKey = System.Windows.DependencyProperty.RegisterReadOnly("IsMinContentWidth", typeof(bool), typeof(ScrollableHorizontalSelector), new System.Windows.FrameworkPropertyMetadata(false));

		/// <summary>Identifies the <see cref="CanScrollLeft"/> dependency property.</summary>
		public static readonly System.Windows.DependencyProperty CanScrollLeftProperty = CanScrollLeftPropertyKey.DependencyProperty;
		/// <summary>Identifies the <see cref="CanScrollRight"/> dependency property.</summary>
		public static readonly System.Windows.DependencyProperty CanScrollRightProperty = CanScrollRightPropertyKey.DependencyProperty;
		/// <summary>Identifies the <see cref="IsMinContentWidth"/> dependency property.</summary>
		public static readonly System.Windows.DependencyProperty IsMinContentWidthProperty = IsMinContentWidthPropertyKey.DependencyProperty;
		internal static readonly System.Windows.DependencyProperty MinContentWidthProperty = System.Windows.DependencyProperty.Register("MinContentWidth", typeof(double), typeof(ScrollableHorizontalSelector), new System.Windows.FrameworkPropertyMetadata(0.0));
		/// <summary>Identifies the <see cref="ScrollOffset"/> dependency property.</summary>
		public static readonly System.Windows.DependencyProperty ScrollOffsetProperty = System.Windows.DependencyProperty.Register("ScrollOffset", typeof(double), typeof(ScrollableHorizontalSelector), new System.Windows.FrameworkPropertyMetadata(0.0));
		internal static readonly System.Windows.DependencyProperty TargetScrollOffsetProperty = System.Windows.DependencyProperty.Register("TargetScrollOffset", typeof(double), typeof(ScrollableHorizontalSelector), new System.Windows.FrameworkPropertyMetadata(0.0));


		// Static members

		/// <summary>
		/// Initializes the <see cref="ScrollableHorizontalSelector"/> type.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static ScrollableHorizontalSelector() {
			// Set the default style
			System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ScrollableHorizontalSelector), new System.Windows.FrameworkPropertyMetadata(typeof(ScrollableHorizontalSelector)));

			// Ensure command bindings work
			System.Windows.Input.CommandManager.RegisterClassCommandBinding(typeof(ScrollableHorizontalSelector), new System.Windows.Input.CommandBinding(System.Windows.Controls.Primitives.ScrollBar.PageLeftCommand, new System.Windows.Input.ExecutedRoutedEventHandler(OnButtonScrollLeftClicked)));
			System.Windows.Input.CommandManager.RegisterClassCommandBinding(typeof(ScrollableHorizontalSelector), new System.Windows.Input.CommandBinding(System.Windows.Controls.Primitives.ScrollBar.PageRightCommand, new System.Windows.Input.ExecutedRoutedEventHandler(OnButtonScrollRightClicked)));

			// Apply metadata
			System.Windows.UIElement.FocusableProperty.OverrideMetadata(typeof(ScrollableHorizontalSelector), new System.Windows.FrameworkPropertyMetadata(false));
			System.Windows.UIElement.SnapsToDevicePixelsProperty.OverrideMetadata(typeof(ScrollableHorizontalSelector), new System.Windows.FrameworkPropertyMetadata(true));
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ScrollableHorizontalSelector"/> class.
		/// </summary>
		public ScrollableHorizontalSelector() {}

		internal double MinContentWidth {
			get { return (double)this.GetValue(ScrollableHorizontalSelector.MinContentWidthProperty); }
			set { this.SetValue(ScrollableHorizontalSelector.MinContentWidthProperty, value); }
		}

		private static void OnButtonScrollLeftClicked(object sender, System.Windows.RoutedEventArgs e) {
			// Get the control
			ScrollableHorizontalSelector selector = (ScrollableHorizontalSelector)sender;

			// Handled
			e.Handled = true;

			// Update scroll offset
			selector.ScrollPageLeftOrRight(false);
		}

		private static void OnButtonScrollRightClicked(object sender, System.Windows.RoutedEventArgs e) {
			// Get the control
			ScrollableHorizontalSelector selector = (ScrollableHorizontalSelector)sender;

			// Handled
			e.Handled = true;

			// Update scroll offset
			selector.ScrollPageLeftOrRight(true);
		}

		private void ScrollPageLeftOrRight(bool rightArrowClicked) {
			if (rightArrowClicked) {
				double newValue = System.Math.Max(this.ActualWidth - this.MinContentWidth, this.TargetScrollOffset - (this.ActualWidth - 20));
				if (this.TargetScrollOffset != newValue) {
					this.TargetScrollOffset = newValue;
					this.AnimateScroll(true);
				}
			}
			else {
				double newValue = System.Math.Min(0, this.TargetScrollOffset + (this.ActualWidth - 20));
				if (this.TargetScrollOffset != newValue) {
					this.TargetScrollOffset = newValue;
					this.AnimateScroll(true);
				}
			}

			// In case the commands were enabled/disabled, refresh the UI
			this.UpdateScrollButtonStates(this.ActualWidth);
		}

		internal void ScrollToContent(double offsetChange) {
			// Bound TargetScrollOffset to its minimum value in case we've gone beyond the real scrollable boundary
			offsetChange = System.Math.Min(0, System.Math.Max(this.ActualWidth - this.MinContentWidth, offsetChange));

			// Don't animate because we're trying to keep focused content visible
			this.TargetScrollOffset = offsetChange;
			this.AnimateScroll(false);

			// No width change occurred, so alter state manually
			this.UpdateScrollButtonStates(this.ActualWidth);
		}

		private void AnimateScroll(bool startAnimating) {
			// Get the current/target scroll offset
			double scrollOffset = this.ScrollOffset;
			double targetScrollOffset = this.TargetScrollOffset;

			// Return if there's nothing to do
			if (scrollOffset == targetScrollOffset) return;

			// Determine duration
			System.TimeSpan duration = (startAnimating ? System.TimeSpan.FromMilliseconds(150) : System.TimeSpan.Zero);
			
			// Create the storyboard
			System.Windows.Media.Animation.Storyboard storyboard = new System.Windows.Media.Animation.Storyboard();

			// Create the animation
			System.Windows.Media.Animation.DoubleAnimation animation = new System.Windows.Media.Animation.DoubleAnimation(this.TargetScrollOffset, duration);
			System.Windows.Media.Animation.Storyboard.SetTargetProperty(animation, new System.Windows.PropertyPath("(0)", ScrollableHorizontalSelector.ScrollOffsetProperty));

			// Start it
			storyboard.Children.Add(animation);
			storyboard.Begin(this);
		}

		internal double TargetScrollOffset {
			get { return (double)this.GetValue(ScrollableHorizontalSelector.TargetScrollOffsetProperty); }
			set { this.SetValue(ScrollableHorizontalSelector.TargetScrollOffsetProperty, value); }
		}

		internal void UpdateScrollButtonStates(double constraintWidth) {
			bool isOverflowing = (this.MinContentWidth > constraintWidth);

			// Start with both scroll directions disabled
			bool canScrollLeft = false;
			bool canScrollRight = false;

			if (isOverflowing) {
				// Scrolling left is possible when not at the far left
				canScrollLeft = (this.TargetScrollOffset != 0);

				// See whether the right overflow edge should be visible
				double deltaX = constraintWidth - this.MinContentWidth - this.TargetScrollOffset;
				canScrollRight = (deltaX < 0);

				// Close any empty space on the right
				if (deltaX > 0) {
					this.TargetScrollOffset = System.Math.Min(0, this.TargetScrollOffset + deltaX);
					this.AnimateScroll(false);
				}
			}
			else if (this.TargetScrollOffset != 0) {
				// Reset location to a "base" location
				this.TargetScrollOffset = 0;
				this.AnimateScroll(false);
			}

			// Update states
			this.CanScrollLeft = canScrollLeft;
			this.CanScrollRight = canScrollRight;
		}

		/// <summary>
		/// Gets a value indicating whether the left chevron scroll button can be pressed.
		/// </summary>
		/// <value>A <see cref="System.Boolean"/> value.</value>
		public bool CanScrollLeft {
			get { return (bool)this.GetValue(ScrollableHorizontalSelector.CanScrollLeftProperty); }
			private set { this.SetValue(ScrollableHorizontalSelector.CanScrollLeftPropertyKey, value); }
		}
		
		/// <summary>
		/// Gets a value indicating whether the right chevron scroll button can be pressed.
		/// </summary>
		/// <value>A <see cref="System.Boolean"/> value.</value>
		public bool CanScrollRight {
			get { return (bool)this.GetValue(ScrollableHorizontalSelector.CanScrollRightProperty); }
			private set { this.SetValue(ScrollableHorizontalSelector.CanScrollRightPropertyKey, value); }
		}
		
		/// <summary>
		/// Gets a value indicating whether the gallery is at its minimum width.
		/// </summary>
		/// <value>A <see cref="System.Boolean"/> value.</value>
		public bool IsMinContentWidth {
			get { return (bool)this.GetValue(ScrollableHorizontalSelector.IsMinContentWidthProperty); }
			internal set { this.SetValue(ScrollableHorizontalSelector.IsMinContentWidthPropertyKey, value); }
		}

		/// <summary>
		/// Gets or sets the current scroll offset.
		/// </summary>
		/// <value>A <see cref="System.Double"/> value.</value>
		public double ScrollOffset {
			get { return (double)this.GetValue(ScrollableHorizontalSelector.ScrollOffsetProperty); }
			internal set { this.SetValue(ScrollableHorizontalSelector.ScrollOffsetProperty, value); }
		}
	}
}
