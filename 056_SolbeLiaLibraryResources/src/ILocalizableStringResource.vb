Imports Microsoft.VisualBasic
Imports System
Imports System.Linq

''' <summary>
''' Contract for a store of strings with one value per language. Save writes to the file last given
''' to Load, so it needs a prior Load, while SaveAs names its own target. Language picks which value
''' is read, and DefaultLanguage is kept separately from it.
''' </summary>
Public Interface ILocalizableStringResource
    ''' <summary>
    ''' Loads string resources from the specified file.
    ''' </summary>
    ''' <param name="FileName">The path and file name of the resource file to load.</param>
    Sub Load(ByVal FileName As String)

    ''' <summary>
    ''' Saves the strings to the file from which they were loaded.
    ''' </summary>
    Sub Save()

    ''' <summary>
    ''' Saves the strings to the specified file.
    ''' </summary>
    ''' <param name="FileName">The path and file name of the resource file.</param>
    Sub SaveAs(ByVal FileName As String)

    ''' <summary>
    ''' Returns true if the resource has changed.
    ''' </summary>
    ReadOnly Property HasChanges() As Boolean
    ''' <summary>
    ''' Gets an array of the available languages.
    ''' </summary>
    ReadOnly Property Languages() As String()

    ''' <summary>
    ''' Gets or sets the current language.
    ''' </summary>
    Property Language() As String

    ''' <summary>
    ''' Gets or sets the application's default language.
    ''' </summary>
    Property DefaultLanguage() As String

    ''' <summary>
    ''' Translates the specified form.
    ''' </summary>
    ''' <param name="Form">The form to be translated.</param>
    Sub TranslateForm(ByVal Form As IForm)
End Interface
