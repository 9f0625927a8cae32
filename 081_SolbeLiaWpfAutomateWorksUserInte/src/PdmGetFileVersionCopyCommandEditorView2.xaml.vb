''' <summary>
''' WPF view tied by the Represents attribute to PdmGetFileVersionCopyCommandEditor for Light and
''' Dark themes. It holds its presenter in DataContext, so the XAML bindings read from it.
''' </summary>
<Interfaces.Application.Represents(GetType(Global.SolbeLia.AutomateWorks.PdmGetFileVersionCopyCommandEditor))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Class PdmGetFileVersionCopyCommandEditorView2
    Implements Interfaces.Application.IView

#Region "Presenter..."

    ''' <summary>
    ''' The generic presenter of this editor.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' Without a local assignment, DataContext inherits the parent's value, and this getter
            ' returns it converted to IPresenter.
            Return Me.DataContext
        End Get

        Set(value As Interfaces.Application.IPresenter)
            Me.DataContext = value
        End Set
    End Property

#End Region

End Class
