using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Automation.Peers;
using QuaneniaSoftware.Windows.Controls;
using QuaneniaSoftware.Windows.Data;
using System.Windows.Input;
using System.Windows.Interop;

namespace QuaneniaSoftware.Windows.Controls.Wizard {
	/// <summary>
	/// Provides the set of available commands for use with a <see cref="Wizard"/>.
	/// </summary>
	public static class WizardCommands {
		
		private static RoutedCommand _backtrackToPageCommand;
		private static RoutedCommand _cancelCommand;
		private static RoutedCommand _finishCommand;
		private static RoutedCommand _goToPageCommand;
		private static RoutedCommand _helpCommand;
		private static RoutedCommand _nextPageCommand;
		private static RoutedCommand _previousPageCommand;
		
		/// <summary>
		/// Occurs when the static properties of the class have an initial value assigned.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static WizardCommands() {
			_backtrackToPageCommand = new RoutedCommand("BacktrackToPage", typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard));
			CommandManager.RegisterClassCommandBinding(typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard), new CommandBinding(_backtrackToPageCommand, OnGoToPageCommandExecuted, OnGoToPageCommandCanExecute));
			_cancelCommand = new RoutedCommand("Cancel", typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard));
			CommandManager.RegisterClassCommandBinding(typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard), new CommandBinding(_cancelCommand, OnCancelCommandExecuted, OnCancelCommandCanExecute));
			_finishCommand = new RoutedCommand("Finish", typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard));
			CommandManager.RegisterClassCommandBinding(typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard), new CommandBinding(_finishCommand, OnFinishCommandExecuted, OnFinishCommandCanExecute));
			_goToPageCommand = new RoutedCommand("GoToPage", typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard));
			CommandManager.RegisterClassCommandBinding(typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard), new CommandBinding(_goToPageCommand, OnGoToPageCommandExecuted, OnGoToPageCommandCanExecute));
			_helpCommand = new RoutedCommand("Help", typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard));
			CommandManager.RegisterClassCommandBinding(typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard), new CommandBinding(_helpCommand, OnHelpCommandExecuted, OnHelpCommandCanExecute));
			_nextPageCommand = new RoutedCommand("NextPage", typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard));
			CommandManager.RegisterClassCommandBinding(typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard), new CommandBinding(_nextPageCommand, OnNextPageCommandExecuted, OnNextPageCommandCanExecute));
			_previousPageCommand = new RoutedCommand("PreviousPage", typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard));
			CommandManager.RegisterClassCommandBinding(typeof(QuaneniaSoftware.Windows.Controls.Wizard.Wizard), new CommandBinding(_previousPageCommand, OnPreviousPageCommandExecuted, OnPreviousPageCommandCanExecute));
		}
		
		
		/// <summary>
		/// Gets the Backtrack To Page command.
		/// </summary>
		/// <value>The Backtrack To Page command.</value>
		/// <remarks>This command enables the user to step back to a specific <see cref="WizardPage"/>, removing the pages visited after it from the page stack.</remarks>
		public static RoutedCommand BacktrackToPage {
			get {
				return WizardCommands._backtrackToPageCommand;
			}
		}
		
		/// <summary>
		/// Gets the Cancel command.
		/// </summary>
		/// <value>The Cancel command.</value>
		/// <remarks>This command fires the Wizard's Cancel events, allowing implementors to handle cancellation of a Wizard session on a per-page level.</remarks>
		public static RoutedCommand Cancel {
			get {
				return WizardCommands._cancelCommand;
			}
		}
		
		private static void OnCancelCommandCanExecute(object sender, CanExecuteRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			
			if (wizard == null) {
				e.CanExecute = false;
				return;
			}
			
			if (wizard.SelectedPage == null) {
				e.CanExecute = false;
				return;
			}
			
			if (wizard.SelectedPage.CancelButtonEnabled != null) {
				e.CanExecute = wizard.SelectedPage.CancelButtonEnabled.Value;
				return;
			}

			e.CanExecute = wizard.CancelButtonEnabled;
		}
		
		private static void OnCancelCommandExecuted(object sender, ExecutedRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			if (wizard == null) return;

			RoutedEventArgs eventArgs = new RoutedEventArgs(Wizard.PreviewCancelEvent, wizard);
			wizard.RaiseEvent(eventArgs);
			if (!eventArgs.Handled) {
				// Fire the selected page Cancel event
				if (wizard.SelectedPage != null) {
					eventArgs.RoutedEvent = WizardPage.CancelEvent;
					eventArgs.Source = wizard.SelectedPage;
					wizard.SelectedPage.OnCancel(eventArgs);
				}

				// Fire the wizard Cancel event if the page did not handle it
				if (!eventArgs.Handled) {
					eventArgs.RoutedEvent = Wizard.CancelEvent;
					eventArgs.Source = wizard;
					wizard.RaiseEvent(eventArgs);
				}
			}
			
			if (!wizard.CancelButtonClosesWindow) return;
			if (BrowserInteropHelper.IsBrowserHosted) return;
			
			// When cancelling, the main window should close, so set the dialog result to false (cancelled)
			Window parent = wizard.FindAncestorWindow();
			if (parent == null) return;

			if (wizard.IsWindowDialogResultUpdatingEnabled) {
				// Wrap this in a try catch since just setting the property will throw an exception (thrown by Microsoft) if the "IsShown" functionality is being used rather than ShowDialog
				try {
					parent.DialogResult = false;
				}
				catch (InvalidOperationException) { }
			}
			
			parent.Close();
		}
		
		/// <summary>
		/// Gets the Finish command.
		/// </summary>
		/// <value>The Finish command.</value>
		/// <remarks>This command fires the Wizard's Finish events, allowing implementors to handle completion of a Wizard session on a per-page level.</remarks>
		public static RoutedCommand Finish {
			get {
				return WizardCommands._finishCommand;
			}
		}
		
		private static void OnFinishCommandCanExecute(object sender, CanExecuteRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			
			if (wizard == null) {
				e.CanExecute = false;
				return;
			}
			
			if (wizard.SelectedPage == null) {
				e.CanExecute = false;
				return;
			}
			
			if ((wizard.FinishButtonEnabled != null) ||
				(wizard.SelectedPage.FinishButtonEnabled != null)) {
				bool buttonEnabled = (wizard.SelectedPage.FinishButtonEnabled == null) ? wizard.FinishButtonEnabled.Value : wizard.SelectedPage.FinishButtonEnabled.Value;
				e.CanExecute = buttonEnabled;
				return;
			}
			
			e.CanExecute = wizard.SelectedIndex == wizard.Items.Count - 1;
		}
		
		private static void OnFinishCommandExecuted(object sender, ExecutedRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			if (wizard == null) return;

			RoutedEventArgs eventArgs = new RoutedEventArgs(Wizard.PreviewFinishEvent, wizard);
			wizard.RaiseEvent(eventArgs);
			if (!eventArgs.Handled) {
				// Fire the selected page Finish event
				if (wizard.SelectedPage != null) {
					eventArgs.RoutedEvent = WizardPage.FinishEvent;
					eventArgs.Source = wizard.SelectedPage;
					wizard.SelectedPage.OnFinish(eventArgs);
				}

				// Fire the wizard Finish event if the page did not handle it
				if (!eventArgs.Handled) {
					eventArgs.RoutedEvent = Wizard.FinishEvent;
					eventArgs.Source = wizard;
					wizard.RaiseEvent(eventArgs);
				}
			}
			
			if (!wizard.FinishButtonClosesWindow) return;
			if (BrowserInteropHelper.IsBrowserHosted) return;
			
			// When finished, the main window should close, so set the dialog result to true (success)
			Window parent = wizard.FindAncestorWindow();
			if (parent == null) return;

			if (wizard.IsWindowDialogResultUpdatingEnabled) {
				// Wrap this in a try catch since just setting the property will throw an exception (thrown by Microsoft) if the "IsShown" functionality is being used rather than ShowDialog
				try {
					parent.DialogResult = true;
				}
				catch (InvalidOperationException) { }
			}
			
			parent.Close();
		}
		
		/// <summary>
		/// Gets the Go To Page command.
		/// </summary>
		/// <value>The Go To Page command.</value>
		/// <remarks>This command enables the user to select a specific <see cref="WizardPage"/> within a <see cref="Wizard"/> by a source object (parameter).</remarks>
		public static RoutedCommand GoToPage {
			get {
				return WizardCommands._goToPageCommand;
			}
		}
		
		private static void OnGoToPageCommandCanExecute(object sender, CanExecuteRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			
			if (wizard == null) {
				e.CanExecute = false;
				return;
			}
			
			if (wizard.SelectedPage == null) {
				e.CanExecute = false;
				return;
			}

			if (e.Parameter is WizardPage) {
				e.CanExecute = wizard.Items.Contains(e.Parameter);
				return;
			}

			if (e.Parameter is int) {
				int index = (int)e.Parameter;
				e.CanExecute = ((index >= 0) && (index < wizard.Items.Count));
				return;
			}

			if (e.Parameter is string) {
				string text = (string)e.Parameter;
				int index;
				if (int.TryParse(text, out index)) {
					e.CanExecute = ((index >= 0) && (index < wizard.Items.Count));
				} else {
					e.CanExecute = wizard.GetPageByName(text) != null;
				}
				return;
			}

			e.CanExecute = false;
		}
		
		private static void OnGoToPageCommandExecuted(object sender, ExecutedRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			if (wizard == null) return;

			WizardPage page = null;

			if (e.Parameter is WizardPage) {
				page = (WizardPage)e.Parameter;
			} else if ((e.Parameter is string) || (e.Parameter is int)) {
				int index = -1;
				if (int.TryParse(e.Parameter.ToString(), out index)) {
					page = (WizardPage)wizard.Items[index];
				} else {
					page = wizard.GetPageByName((string)e.Parameter);
				}
			}

			if (page == null) return;

			if (e.Command != WizardCommands.BacktrackToPage) {
				wizard.SetSelectedPage(page, WizardPageSelectionFlags.ForwardProgress | WizardPageSelectionFlags.GoToPageCommand);
				return;
			}

			if ((wizard.PageSequenceType == WizardPageSequenceType.Stack) && (wizard.PageStack.Count > 0)) {
				// Remove the pages visited after the target page from the stack
				int stackIndex = wizard.PageStack.IndexOf(page.Name);
				while (stackIndex-- > 0)
					wizard.PageStack.RemoveAt(0);
			}

			wizard.SetSelectedPage(page, WizardPageSelectionFlags.BackwardProgress | WizardPageSelectionFlags.BacktrackToPageCommand);
		}
		
		/// <summary>
		/// Gets the Help command.
		/// </summary>
		/// <value>The Help command.</value>
		/// <remarks>This command fires the Wizard's <see cref="QuaneniaSoftware.Windows.Controls.Wizard.Wizard.Help"/> events, allowing implementors to handle contextual help of a Wizard session on a per-page level.</remarks>
		public static RoutedCommand Help {
			get {
				return WizardCommands._helpCommand;
			}
		}
		
		private static void OnHelpCommandCanExecute(object sender, CanExecuteRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			
			if (wizard == null) {
				e.CanExecute = false;
				return;
			}
			
			if (wizard.SelectedPage == null) {
				e.CanExecute = false;
				return;
			}
			
			if (wizard.SelectedPage.HelpButtonEnabled != null) {
				e.CanExecute = wizard.SelectedPage.HelpButtonEnabled.Value;
				return;
			}

			e.CanExecute = wizard.HelpButtonEnabled;
		}
		
		private static void OnHelpCommandExecuted(object sender, ExecutedRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			if (wizard == null) return;
			
			RoutedEventArgs eventArgs = new RoutedEventArgs(Wizard.PreviewHelpEvent, wizard);
			wizard.RaiseEvent(eventArgs);
			if (eventArgs.Handled) return;

			// Fire the selected page Help event
			if (wizard.SelectedPage != null) {
				eventArgs.RoutedEvent = WizardPage.HelpEvent;
				eventArgs.Source = wizard.SelectedPage;
				wizard.SelectedPage.OnHelp(eventArgs);
			}

			if (eventArgs.Handled)
				return;

			// Fire the wizard Help event if the page did not handle it
			eventArgs.RoutedEvent = Wizard.HelpEvent;
			eventArgs.Source = wizard;
			wizard.RaiseEvent(eventArgs);
		}
		
		/// <summary>
		/// Gets the Next Page command.
		/// </summary>
		/// <value>The Next Page command.</value>
		/// <remarks>This command enables the user to select the next available <see cref="WizardPage"/> within a <see cref="Wizard"/>.</remarks>
		public static RoutedCommand NextPage {
			get {
				return WizardCommands._nextPageCommand;
			}
		}
		
		private static void OnNextPageCommandCanExecute(object sender, CanExecuteRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			
			if (wizard == null) {
				e.CanExecute = false;
				return;
			}
			
			if (wizard.SelectedPage == null) {
				e.CanExecute = false;
				return;
			}
			
			if ((wizard.NextButtonEnabled != null) ||
				(wizard.SelectedPage.NextButtonEnabled != null)) {
				bool buttonEnabled = (wizard.SelectedPage.NextButtonEnabled == null) ? wizard.NextButtonEnabled.Value : wizard.SelectedPage.NextButtonEnabled.Value;
				e.CanExecute = buttonEnabled;
				return;
			}
			
			WizardPage nextPage = wizard.SelectedPage.NextPage as WizardPage;
			if (nextPage != null) {
				e.CanExecute = wizard.Items.Contains(nextPage);
				return;
			}

			if ((wizard.SelectedPage.NextPage is int) || (wizard.SelectedPage.NextPage is string)) {
				int index = -1;
				if (int.TryParse(wizard.SelectedPage.NextPage.ToString(), out index)) {
					e.CanExecute = ((index >= 0) && (index < wizard.Items.Count));
				} else {
					e.CanExecute = wizard.GetPageByName((string)wizard.SelectedPage.NextPage) != null;
				}
				return;
			}
			
			e.CanExecute = wizard.GetAdjacentPage(wizard.SelectedIndex, true, false) != null;
		}
		
		private static void OnNextPageCommandExecuted(object sender, ExecutedRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			if (wizard == null) return;
			if (wizard.SelectedPage == null) return;

			WizardPage page = null;

			WizardPage nextPage = wizard.SelectedPage.NextPage as WizardPage;
			if (nextPage != null) {
				page = (WizardPage)wizard.SelectedPage.NextPage;
			} else if ((wizard.SelectedPage.NextPage is int) || (wizard.SelectedPage.NextPage is string)) {
				int index = -1;
				if (int.TryParse(wizard.SelectedPage.NextPage.ToString(), out index)) {
					page = (WizardPage)wizard.Items[index];
				} else {
					page = wizard.GetPageByName((string)wizard.SelectedPage.NextPage);
				}
			} else {
				page = wizard.GetAdjacentPage(wizard.SelectedIndex, true, false);
			}
			
			if (page != null) {
				wizard.SetSelectedPage(page, WizardPageSelectionFlags.ForwardProgress | WizardPageSelectionFlags.NextPageCommand);
			}
		}
		
		/// <summary>
		/// Gets the Previous Page command.
		/// </summary>
		/// <value>The Previous Page command.</value>
		/// <remarks>This command enables the user to select the previous available <see cref="WizardPage"/> within a <see cref="Wizard"/>.</remarks>
		public static RoutedCommand PreviousPage {
			get {
				return WizardCommands._previousPageCommand;
			}
		}
		
		private static void OnPreviousPageCommandCanExecute(object sender, CanExecuteRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			
			if (wizard == null) {
				e.CanExecute = false;
				return;
			}
			
			if (wizard.SelectedPage == null) {
				e.CanExecute = false;
				return;
			}

			if ((wizard.BackButtonEnabled != null) ||
				(wizard.SelectedPage.BackButtonEnabled != null)) {
				bool buttonEnabled = (wizard.SelectedPage.BackButtonEnabled == null) ? wizard.BackButtonEnabled.Value : wizard.SelectedPage.BackButtonEnabled.Value;
				e.CanExecute = buttonEnabled;
				return;
			}
			
			if (wizard.PageSequenceType == WizardPageSequenceType.Stack) {
				e.CanExecute = wizard.PageStack.Count > 1;
				return;
			}
			
			WizardPage previousPage = wizard.SelectedPage.PreviousPage as WizardPage;
			if (previousPage != null) {
				e.CanExecute = wizard.Items.Contains(previousPage);
				return;
			}

			if ((wizard.SelectedPage.PreviousPage is int) || (wizard.SelectedPage.PreviousPage is string)) {
				int index = -1;
				if (int.TryParse(wizard.SelectedPage.PreviousPage.ToString(), out index)) {
					e.CanExecute = ((index >= 0) && (index < wizard.Items.Count));
				} else {
					e.CanExecute = wizard.GetPageByName((string)wizard.SelectedPage.PreviousPage) != null;
				}
				return;
			}

			e.CanExecute = wizard.GetAdjacentPage(wizard.SelectedIndex, false, false) != null;
		}
		
		private static void OnPreviousPageCommandExecuted(object sender, ExecutedRoutedEventArgs e) {
			QuaneniaSoftware.Windows.Controls.Wizard.Wizard wizard = sender as QuaneniaSoftware.Windows.Controls.Wizard.Wizard;
			if (wizard == null) return;

			WizardPage page = null;

			if (wizard.PageSequenceType == WizardPageSequenceType.Stack) {
				// Remove the current page from the stack
				if (wizard.PageStack.Count > 0)
					wizard.PageStack.RemoveAt(0);

				// Get the previous page 
				if (wizard.PageStack.Count > 0)
					page = wizard.GetPageByName(wizard.PageStack[0]);

				if ((page == null) && (wizard.Items.Count > 0)) {
					// There was no known page in the stack, so fall back on the first page
					page = (WizardPage)wizard.Items[0];
				}
			} else {
				WizardPage previousPage = wizard.SelectedPage.PreviousPage as WizardPage;
				if (previousPage != null) {
					page = (WizardPage)wizard.SelectedPage.PreviousPage;
				} else if ((wizard.SelectedPage.PreviousPage is int) || (wizard.SelectedPage.PreviousPage is string)) {
					int index = -1;
					if (int.TryParse(wizard.SelectedPage.PreviousPage.ToString(), out index)) {
						page = (WizardPage)wizard.Items[index];
					} else {
						page = wizard.GetPageByName((string)wizard.SelectedPage.PreviousPage);
					}
				} else {
					page = wizard.GetAdjacentPage(wizard.SelectedIndex, false, false);
				}
			}
			
			if (page != null) {
				wizard.SetSelectedPage(page, WizardPageSelectionFlags.BackwardProgress | WizardPageSelectionFlags.PreviousPageCommand);
			}
		}
	}
}
