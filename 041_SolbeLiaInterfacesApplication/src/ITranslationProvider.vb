Imports System.Collections.Generic
Imports System.Globalization

''' <summary>
''' Provides methods and properties used to translate from path to a string.
''' </summary>
Public Interface ITranslationProvider

	''' <summary>
	''' Translates the path to a word or phrase.
	''' </summary>
	''' <param name="path">The path used to retrieve the translated value.</param>
	''' <returns>The string.</returns>
	''' <remarks>If the path does not exist, the last property of the path is
	''' converted into a ttile case string and spliced. For example, if the path
	''' "Menu.HelloWorld" returns the string "Hello World"</remarks>
	''' <exception cref="ArgumentNullException">If the path is NULL (Nothing).</exception>
	Function Translate(ByVal path As String) As String

	''' <summary>
	''' Returns a localized string within a default value.
	''' </summary>
	''' <param name="path">The path to the localized string.</param>
	''' <param name="defaultValue">The default value.</param>
	''' <returns>
	'''Returns the localized string if it exists; otherwise, returns the default value.
	''' </returns>
	''' <exception cref="System.ArgumentNullException">
	''' If the path or <paramref name="defaultValue"/> is NULL (or Nothing).</exception>
	Function Translate(ByVal path As String, ByVal defaultValue As String) As String

	''' <summary>
	''' Determines whether the specified path is present in localization files.
	''' </summary>
	''' <param name="path">
	''' Path to a configuration section being searched for.
	''' </param>
	''' <returns>
	''' true if the specified path is present; otherwise, false.
	''' </returns>
	''' <exception cref="System.ArgumentNullException">
	''' If the path is NULL (Nothing). 
	''' </exception>
	Function PathExists(ByVal path As String) As Boolean

	''' <summary>
	''' Finds the specified path in translation files and, if found, indicates
	''' whether the path has at least one child based on the child section wildcard.
	''' </summary>
	''' <param name="path">Path of the parent section.</param>
	''' <param name="childSectionWildcard">
	''' Wildcard used to find child sections.
	''' </param>
	''' <returns>
	''' true if the section has at least one child section that matches the 
	''' specified wildcard; otherwise, false.
	''' </returns>
	''' <exception cref="ArgumentNullException">
	''' Path or childSectionWildcard is Nothing or empty.
	''' </exception>
	Function PathHasChildren(ByVal path As String, ByVal childSectionWildcard As String) As Boolean

	''' <summary>
	''' Gets or sets the active language.
	''' </summary>
	Property CurrentLanguage() As CultureInfo


	''' <summary>
	''' List of languages currently available.
	''' </summary>
	ReadOnly Property Languages() As IEnumerable(Of CultureInfo)

End Interface
