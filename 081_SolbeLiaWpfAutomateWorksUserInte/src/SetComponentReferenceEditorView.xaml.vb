' View tagged with SetComponentReferenceCommandEditorPresenter. The presenter is kept in
' DataContext, and its getter converts DataContext back to IPresenter.
Imports System.Windows.Controls
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SetComponentReferenceCommandEditorPresenter))>
Public Class SetComponentReferenceEditorView
   Inherits UserControl
   Implements IView

   Public Overloads Property Presenter As IPresenter Implements IView.Presenter
      Get
         Return DataContext
      End Get
      Set(value As IPresenter)
         DataContext = value
      End Set
   End Property
End Class
