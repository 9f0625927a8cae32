' A WPF view whose attribute names TableItemDefinitionsEditorPresenter; it holds that presenter as
' its DataContext so its XAML bindings resolve against it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.TableItemDefinitionsEditorPresenter))> _
Partial Public Class TableItemDefinitionsEditorView
    Inherits UserControl
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "IView Implementation"

    ''' <summary>
    ''' There is no field behind this, so DataContext and Presenter always refer to the same object.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

#End Region

End Class
