' Defines an output-type presenter that adds no batch steps of its own and passes its parent and
' section straight to the base presenter.
Imports SolbeLia.Library.Services
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Security.Databases

Namespace SolbeLia.ObveVik
Public Class PrintModeNotOutputPresenter
  Inherits PrintModeOutputTypePresenter


  Public Sub New(parent As TableViewItemPresenter, definition As PrintModeOutputSection)
    MyBase.New(parent, definition)
  End Sub

  ''' <summary>
  ''' An empty iterator body yields an empty sequence, never Nothing.
  ''' </summary>
  Public Overrides Iterator Function CreateBatchProcessSteps() As IEnumerable(Of BatchProcessStep)

  End Function

End Class
End Namespace
