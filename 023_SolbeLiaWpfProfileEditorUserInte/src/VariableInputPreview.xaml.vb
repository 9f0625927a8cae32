' Hosts the preview of a variable input section, marked for its presenter under "Preview"; the
' presenter is held as DataContext for the XAML bindings.
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf.Helpers

''' <summary>
''' Interaction logic for VariableInputPreview.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.VariableInputSectionPresenter), "Preview")>
Public Class VariableInputPreview : Inherits UserControl : Implements IView

    #Region "Constructors"

    Public Sub New()

        ' Loads the XAML content; without this call the control would stay empty.
        Me.InitializeComponent()
    End Sub

    #End Region


    ''' <summary>
    ''' Gets/Sets the presenter
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Setting DataContext also passes the presenter down to child elements that inherit
            ' it.
            DataContext = value
        End Set
    End Property

End Class
