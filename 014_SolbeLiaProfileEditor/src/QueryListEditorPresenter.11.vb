Imports System.Threading
Imports SolbeLia.ObveVik

''' <summary>Provides editor presentation logic for QueryList <see cref="Section"/>'s.</summary>
''' <remarks>
'''   Creating a list editor presenter that has nested sub-editor presenters require the programmer
'''   to override both the <see cref="CreateSubEditorPresenters"/> and <see cref="UpdateSubEditorPresenters"/>
'''   methods.
''' </remarks>
Public Class QueryListEditorPresenter
   Inherits ListEditorPresenter(Of QueryListSection)

#Region "Methods"

   ''' <summary>
   ''' After the base open, hands this section's database connection to the nested connection
   ''' editor; the assignment repeats on every open, so the nested editor follows the current
   ''' model.
   ''' </summary>
   Protected Overrides Async Function OpenAsync(cancellationToken As CancellationToken) As Task
      Await MyBase.OpenAsync(cancellationToken) ' It all starts here

      ' Setting properties on sub-editor presenters can only occur after they have been created/updated.
      Me.DatabaseConnectionEditorPresenter.Model = Me.Model.DatabaseConnection
   End Function

#End Region

End Class
