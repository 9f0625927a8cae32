namespace QuaneniaSoftware.Windows.Controls.Wizard.Themes
{
	using System.Windows;

	/// <summary>
	/// Represents the resource dictionary contents that are common among all themes.
	/// </summary>
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	public abstract class AeroWizardCommonDictionary : AeroWizardBaseDictionary
	{
		private static ComponentResourceKey buttonContainerBackgroundBrushKey;
		private static ComponentResourceKey buttonContainerBorderBrushKey;
		private static ComponentResourceKey commandButtonArrowForegroundBrushKey;
		private static ComponentResourceKey commandButtonBackgroundHoverBrushKey;
		private static ComponentResourceKey commandButtonBackgroundPressedBrushKey;
		private static ComponentResourceKey commandButtonBorderFocusedBrushKey;
		private static ComponentResourceKey commandButtonBorderHoverBrushKey;
		private static ComponentResourceKey commandButtonBorderPressedBrushKey;
		private static ComponentResourceKey commandButtonForegroundHoverBrushKey;
		private static ComponentResourceKey commandButtonForegroundNormalBrushKey;
		private static ComponentResourceKey navigationArrowForegroundBrushKey;
		private static ComponentResourceKey navigationArrowBackgroundBrushKey;
		private static ComponentResourceKey navigationButtonBackgroundDisabledBrushKey;
		private static ComponentResourceKey navigationButtonBackgroundHoverBrushKey;
		private static ComponentResourceKey navigationButtonBackgroundNormalBrushKey;
		private static ComponentResourceKey navigationButtonBackgroundPressedBrushKey;
		private static ComponentResourceKey navigationButtonForegroundDisabledBrushKey;
		private static ComponentResourceKey navigationButtonForegroundNormalBrushKey;
		private static ComponentResourceKey navigationButtonShadowBrushKey;
		private static ComponentResourceKey pageInteriorBackgroundBrushKey;
		private static ComponentResourceKey pageInteriorHeaderBackgroundBrushKey;
		private static ComponentResourceKey pageInteriorHeaderForegroundBrushKey;
		private static ComponentResourceKey pageStyleKey;

		/// <summary>
		/// Gets the key for retrieving the background brush for the containing button container.
		/// </summary>
		public static ResourceKey ButtonContainerBackgroundBrushKey
		{
			get
			{
				if (buttonContainerBackgroundBrushKey == null)
					buttonContainerBackgroundBrushKey = new ComponentResourceKey(typeof(AeroWizard), "ButtonContainerBackgroundBrush");
				return buttonContainerBackgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the border brush for the containing button container.
		/// </summary>
		public static ResourceKey ButtonContainerBorderBrushKey
		{
			get
			{
				if (buttonContainerBorderBrushKey == null)
					buttonContainerBorderBrushKey = new ComponentResourceKey(typeof(AeroWizard), "ButtonContainerBorderBrush");
				return buttonContainerBorderBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the foreground brush for the window command button arrow.
		/// </summary>
		public static ResourceKey CommandButtonArrowForegroundBrushKey
		{
			get
			{
				if (commandButtonArrowForegroundBrushKey == null)
					commandButtonArrowForegroundBrushKey = new ComponentResourceKey(typeof(AeroWizard), "CommandButtonArrowForegroundBrush");
				return commandButtonArrowForegroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the background brush for the window command button in the hover state.
		/// </summary>
		public static ResourceKey CommandButtonBackgroundHoverBrushKey
		{
			get
			{
				if (commandButtonBackgroundHoverBrushKey == null)
					commandButtonBackgroundHoverBrushKey = new ComponentResourceKey(typeof(AeroWizard), "CommandButtonBackgroundHoverBrush");
				return commandButtonBackgroundHoverBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the background brush for the window command button in the pressed state.
		/// </summary>
		public static ResourceKey CommandButtonBackgroundPressedBrushKey
		{
			get
			{
				if (commandButtonBackgroundPressedBrushKey == null)
					commandButtonBackgroundPressedBrushKey = new ComponentResourceKey(typeof(AeroWizard), "CommandButtonBackgroundPressedBrush");
				return commandButtonBackgroundPressedBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the border brush for the window command button in the focused state.
		/// </summary>
		public static ResourceKey CommandButtonBorderFocusedBrushKey
		{
			get
			{
				if (commandButtonBorderFocusedBrushKey == null)
					commandButtonBorderFocusedBrushKey = new ComponentResourceKey(typeof(AeroWizard), "CommandButtonBorderFocusedBrush");
				return commandButtonBorderFocusedBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the border brush for the window command button in the hover state.
		/// </summary>
		public static ResourceKey CommandButtonBorderHoverBrushKey
		{
			get
			{
				if (commandButtonBorderHoverBrushKey == null)
					commandButtonBorderHoverBrushKey = new ComponentResourceKey(typeof(AeroWizard), "CommandButtonBorderHoverBrush");
				return commandButtonBorderHoverBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the border brush for the window command button in the pressed state.
		/// </summary>
		public static ResourceKey CommandButtonBorderPressedBrushKey
		{
			get
			{
				if (commandButtonBorderPressedBrushKey == null)
					commandButtonBorderPressedBrushKey = new ComponentResourceKey(typeof(AeroWizard), "CommandButtonBorderPressedBrush");
				return commandButtonBorderPressedBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the foreground brush for the window command button in the hover state.
		/// </summary>
		public static ResourceKey CommandButtonForegroundHoverBrushKey
		{
			get
			{
				if (commandButtonForegroundHoverBrushKey == null)
					commandButtonForegroundHoverBrushKey = new ComponentResourceKey(typeof(AeroWizard), "CommandButtonForegroundHoverBrush");
				return commandButtonForegroundHoverBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the foreground brush for the window command button in the normal state.
		/// </summary>
		public static ResourceKey CommandButtonForegroundNormalBrushKey
		{
			get
			{
				if (commandButtonForegroundNormalBrushKey == null)
					commandButtonForegroundNormalBrushKey = new ComponentResourceKey(typeof(AeroWizard), "CommandButtonForegroundNormalBrush");
				return commandButtonForegroundNormalBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the foreground brush for the navigation arrow.
		/// </summary>
		public static ResourceKey NavigationArrowForegroundBrushKey
		{
			get
			{
				if (navigationArrowForegroundBrushKey == null)
					navigationArrowForegroundBrushKey = new ComponentResourceKey(typeof(AeroWizard), "NavigationArrowForegroundBrush");
				return navigationArrowForegroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the background brush for the navigation arrow.
		/// </summary>
		public static ResourceKey NavigationArrowBackgroundBrushKey
		{
			get
			{
				if (navigationArrowBackgroundBrushKey == null)
					navigationArrowBackgroundBrushKey = new ComponentResourceKey(typeof(AeroWizard), "NavigationArrowBackgroundBrush");
				return navigationArrowBackgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the background brush for the navigation button in the disabled state.
		/// </summary>
		public static ResourceKey NavigationButtonBackgroundDisabledBrushKey
		{
			get
			{
				if (navigationButtonBackgroundDisabledBrushKey == null)
					navigationButtonBackgroundDisabledBrushKey = new ComponentResourceKey(typeof(AeroWizard), "NavigationButtonBackgroundDisabledBrush");
				return navigationButtonBackgroundDisabledBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the background brush for the navigation button in the hover state.
		/// </summary>
		public static ResourceKey NavigationButtonBackgroundHoverBrushKey
		{
			get
			{
				if (navigationButtonBackgroundHoverBrushKey == null)
					navigationButtonBackgroundHoverBrushKey = new ComponentResourceKey(typeof(AeroWizard), "NavigationButtonBackgroundHoverBrush");
				return navigationButtonBackgroundHoverBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the background brush for the navigation button in the normal state.
		/// </summary>
		public static ResourceKey NavigationButtonBackgroundNormalBrushKey
		{
			get
			{
				if (navigationButtonBackgroundNormalBrushKey == null)
					navigationButtonBackgroundNormalBrushKey = new ComponentResourceKey(typeof(AeroWizard), "NavigationButtonBackgroundNormalBrush");
				return navigationButtonBackgroundNormalBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the background brush for the navigation button in the pressed state.
		/// </summary>
		public static ResourceKey NavigationButtonBackgroundPressedBrushKey
		{
			get
			{
				if (navigationButtonBackgroundPressedBrushKey == null)
					navigationButtonBackgroundPressedBrushKey = new ComponentResourceKey(typeof(AeroWizard), "NavigationButtonBackgroundPressedBrush");
				return navigationButtonBackgroundPressedBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the foreground brush for the navigation button in the disabled state.
		/// </summary>
		public static ResourceKey NavigationButtonForegroundDisabledBrushKey
		{
			get
			{
				if (navigationButtonForegroundDisabledBrushKey == null)
					navigationButtonForegroundDisabledBrushKey = new ComponentResourceKey(typeof(AeroWizard), "NavigationButtonForegroundDisabledBrush");
				return navigationButtonForegroundDisabledBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the foreground brush for the navigation button in the normal state.
		/// </summary>
		public static ResourceKey NavigationButtonForegroundNormalBrushKey
		{
			get
			{
				if (navigationButtonForegroundNormalBrushKey == null)
					navigationButtonForegroundNormalBrushKey = new ComponentResourceKey(typeof(AeroWizard), "NavigationButtonForegroundNormalBrush");
				return navigationButtonForegroundNormalBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the shadow brush for the navigation button.
		/// </summary>
		public static ResourceKey NavigationButtonShadowBrushKey
		{
			get
			{
				if (navigationButtonShadowBrushKey == null)
					navigationButtonShadowBrushKey = new ComponentResourceKey(typeof(AeroWizard), "NavigationButtonShadowBrush");
				return navigationButtonShadowBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the interior background brush for the <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageInteriorBackgroundBrushKey
		{
			get
			{
				if (pageInteriorBackgroundBrushKey == null)
					pageInteriorBackgroundBrushKey = new ComponentResourceKey(typeof(AeroWizard), "PageInteriorBackgroundBrush");
				return pageInteriorBackgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the interior header background brush for the <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageInteriorHeaderBackgroundBrushKey
		{
			get
			{
				if (pageInteriorHeaderBackgroundBrushKey == null)
					pageInteriorHeaderBackgroundBrushKey = new ComponentResourceKey(typeof(AeroWizard), "PageInteriorHeaderBackgroundBrush");
				return pageInteriorHeaderBackgroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the interior header foreground brush for the <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageInteriorHeaderForegroundBrushKey
		{
			get
			{
				if (pageInteriorHeaderForegroundBrushKey == null)
					pageInteriorHeaderForegroundBrushKey = new ComponentResourceKey(typeof(AeroWizard), "PageInteriorHeaderForegroundBrush");
				return pageInteriorHeaderForegroundBrushKey;
			}
		}

		/// <summary>
		/// Gets the key for retrieving the <see cref="Style"/> for specific features of the <see cref="Page"/>.
		/// </summary>
		public static ResourceKey PageStyleKey
		{
			get
			{
				if (pageStyleKey == null)
					pageStyleKey = new ComponentResourceKey(typeof(AeroWizard), "PageStyle");
				return pageStyleKey;
			}
		}
	}
}
