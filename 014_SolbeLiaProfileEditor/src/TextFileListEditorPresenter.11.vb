Imports System.Diagnostics.CodeAnalysis
Imports System.Threading
Imports SolbeLia.ObveVik

''' <summary>Provides editor presentation logic for TextFileList <see cref="Section"/>'s.</summary>
''' <remarks>
'''   Creating a list editor presenter that has nested sub-editor presenters require the programmer
'''   to override both the <see cref="CreateSubEditorPresenters"/> and <see cref="UpdateSubEditorPresenters"/>
'''   methods.
''' </remarks>
Public Class TextFileListEditorPresenter
   Inherits ListEditorPresenter(Of TextFileSection)

#Region "Methods"

   ''' <summary>
   ''' A text file list passes no connection to a nested editor, so opening only runs the base
   ''' open with the same cancellation token.
   ''' </summary>
   <SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")>
   Protected Overrides Async Function OpenAsync(cancellationToken As CancellationToken) As Task
      Await MyBase.OpenAsync(cancellationToken) ' It all starts here

   End Function

#End Region

End Class
