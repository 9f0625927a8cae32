' Binds this editor view to the table item reference editor presenter by storing it as
' DataContext.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Wpf.ProfileEditor.Icons

<Represents(GetType(TableItemReferenceEditorPresenter))>
Public Class TableItemReferenceDefinitionEditorView
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' The getter and setter share DataContext, so a presenter assigned directly to
            ' DataContext also reads back here.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
