Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.EnterpriseLibrary.Common.Configuration

Public Class CreateNewSection
  Inherits SelectedSectionItem

  ''' <summary>
  ''' Resolved from the Enterprise Library container. Resolution fails if no ITranslationProvider
  ''' is registered.
  ''' </summary>
  Private Shared Function TranslateHeader() As String
    Dim _translationProvider = EnterpriseLibraryContainer.Current.GetInstance(Of ITranslationProvider)()
    Return _translationProvider.Translate("Modes.ProfileEditorMode.ProfileSections.SelectedSection.CreateNew")
  End Function

  ''' <summary>
  ''' Friend: outside this assembly, SelectedSectionItem.CreateNew is the only instance.
  ''' </summary>
  Friend Sub New()
    MyBase.New(TranslateHeader())

  End Sub

  ''' <summary>
  ''' The section type of the last section made through this entry.
  ''' </summary>
  Public Property NewSectionType As Type

End Class
