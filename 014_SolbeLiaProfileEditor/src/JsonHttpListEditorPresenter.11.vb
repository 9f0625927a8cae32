Imports System.Diagnostics.CodeAnalysis
Imports System.Threading
Imports SolbeLia.ObveVik

''' <summary>Provides editor presentation logic for JsonHttpList <see cref="Section"/>'s.</summary>
''' <remarks>
'''   Creating a list editor presenter that has nested sub-editor presenters require the programmer
'''   to override both the <see cref="CreateSubEditorPresenters"/> and <see cref="UpdateSubEditorPresenters"/>
'''   methods.
''' </remarks>
Public Class JsonHttpListEditorPresenter
   Inherits ListEditorPresenter(Of JsonHttpListSection)

#Region "Methods"

   ''' <summary>
   ''' Opens the base list editor first, then hands this section's HTTP connection to the nested
   ''' connection editor on every open, so the nested editor follows the current list model.
   ''' </summary>
   <SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")>
   Protected Overrides Async Function OpenAsync(cancellationToken As CancellationToken) As Task
      Await MyBase.OpenAsync(cancellationToken) ' It all starts here

      ' Setting properties on sub-editor presenters can only occur after they have been created/updated.
      Me.HttpConnectionEditorPresenter.Model = Me.Model.HttpConnection
   End Function

#End Region

End Class
