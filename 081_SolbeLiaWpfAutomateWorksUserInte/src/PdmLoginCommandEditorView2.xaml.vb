Imports System.Windows.Controls

<Interfaces.Application.Represents(GetType(Global.SolbeLia.AutomateWorks.PdmLoginCommandEditor))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Class PdmLoginCommandEditorView2
    Implements Interfaces.Application.IView

    ''' <summary>
    ''' InitializeComponent creates the PasswordBox and hooks its PasswordChanged handler from
    ''' the XAML, so code placed before that call would find PasswordBox still Nothing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The generic presenter of this editor.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' Only an IPresenter may sit in DataContext; any other object there makes this
            ' conversion throw at run time.
            Return Me.DataContext
        End Get

        Set(value As Interfaces.Application.IPresenter)
            ' Setting DataContext here makes the presenter the binding source and also raises
            ' DataContextChanged, handled below.
            Me.DataContext = value
        End Set
    End Property

    #Region "Event handlers..."

    ''' <summary>
    ''' Passes the SecureString instance of the password box password property to its coresponding view model secure string property,
    ''' in an effort to support secure string binding to a PasswordBox instance.
    ''' </summary>
    Private Sub PasswordBox_PasswordChanged(ByVal sender As Object, ByVal e As QuaneniaSoftware.Windows.SecureStringPropertyChangedRoutedEventArgs)

     End Sub

    #End Region

    ''' <summary>
    ''' Set the initial focus upon DataContext assignement to text input element view model property.
    ''' </summary>
    Private Sub PdmLoginCommandEditorView_DataContextChanged(sender As Object, e As Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged

        If Me.DataContext IsNot Nothing Then

        End If

    End Sub

End Class
