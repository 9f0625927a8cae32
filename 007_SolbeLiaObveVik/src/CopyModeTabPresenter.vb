Imports SolbeLia.Interfaces
Imports System
Imports SolbeLia.ObveVik.Library.Cad.Settings
Namespace SolbeLia.ObveVik
   Public Class CopyModeTabPresenter
      Inherits TableViewTabPresenter

      ''' <summary>
      ''' ContentPresenter must be a TableViewGridPresenter, or CType throws InvalidCastException.
      ''' </summary>
      Public Overrides Async Function FinishCurrentEdit(ByVal sender As Object) As Threading.Tasks.Task
         ' First, let parent table view raise it's events
         Await MyBase.FinishCurrentEdit(sender)

         ' Now update all selected rows
         Await CType(Me.ContentPresenter, TableViewGridPresenter).Update(sender, Nothing)
      End Function

   End Class

End Namespace
