using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Collections;

namespace QuaneniaSoftware.Windows.Controls.Wizard {
	/// <summary>
	/// Represents behavior flags for page selection.
	/// </summary>
	[SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flags")]
	[Flags]
	public enum WizardPageSelectionFlags {
  
		/// <summary>Specifies backward progress.</summary>
		BackwardProgress			= 0x0001,
  
		/// <summary>Specifies forward progress.</summary>
		ForwardProgress				= 0x0002,
  
		/// <summary>Specifies a programmatic change.</summary>
		Programmatic				= 0x0004,

		/// <summary>Specifies the page change came from the Wizard's <see cref="Wizard.NextPageCommand"/>.</summary>
		NextPageCommand				= 0x0008,

		/// <summary>Specifies the page change came from the Wizard's <see cref="Wizard.PreviousPageCommand"/>.</summary>
		PreviousPageCommand			= 0x0010,

		/// <summary>Specifies the page change came from the Wizard's <see cref="Wizard.GoToPageCommand"/>.</summary>
		GoToPageCommand				= 0x0020,

		/// <summary>Specifies the page change came from the Wizard's <see cref="Wizard.BacktrackToPageCommand"/>.</summary>
		BacktrackToPageCommand		= 0x0040,
		
		/// <summary>Specifies forward progress and a programmatic change.</summary>
		Default						= ForwardProgress | Programmatic,
		
	}

	/// <summary>
	/// Represents a type of page sequence.
	/// </summary>
	public enum WizardPageSequenceType {

		/// <summary>
		/// A normal page sequence.
		/// </summary>
		Normal			= 0x0000,

		/// <summary>
		/// A stack page sequence.
		/// </summary>
		Stack			= 0x0001,
		
	}

	/// <summary>
	/// Represents the type of page.
	/// </summary>
	public enum WizardPageType {

		/// <summary>
		/// A blank page.
		/// </summary>
		Blank,

		/// <summary>
		/// Pages that form the interior of the wizard.
		/// </summary>
		Interior,

		/// <summary>
		/// Pages that form the exterior of the wizard.
		/// </summary>
		Exterior,

	}

	/// <summary>
	/// Represents a button used to cancel a wizard window.
	/// </summary>
	public enum WizardWindowCancelButton {

		/// <summary>No cancel button is visible.</summary>
		None,

		/// <summary>The cancel button is visible.</summary>
		Cancel,

	}
		
	/// <summary>
	/// Represents a default button on a wizard window dialog.
	/// </summary>
	public enum WizardWindowDefaultButton {

		/// <summary>No default button is visible.</summary>
		None,

		/// <summary>The next button is the default.</summary>
		Next,

		/// <summary>The finish button is the default.</summary>
		Finish,

		/// <summary>The finish button is the default if on the last wizard page; otherwise, the next button is the default.</summary>
		FinishThenNext,

		/// <summary>The next button is the default unless on the last wizard page in which case the finish button is the default.</summary>
		NextThenFinish,
	}

	/// <summary>
	/// Represents the behavior of the title of a wizard window.
	/// </summary>
	public enum WizardWindowTitleBehavior {

		/// <summary>No title is displayed.</summary>
		None,

		/// <summary>The title of the current page is displayed.</summary>
		PageTitle,

		/// <summary>The caption of the current page is displayed.</summary>
		PageCaption,

		/// <summary>The <see cref="Window.Title"/> is displayed.</summary>
		Custom,

	}
}
