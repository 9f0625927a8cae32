Imports System.Windows.Controls
Imports System.Windows

''' <summary>
''' Class to select a template based on null content
''' </summary>
''' <remarks></remarks>
Public Class NullTemplateSelector
    Inherits DataTemplateSelector

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

        Dim frameworkElement As FrameworkElement = TryCast(container, FrameworkElement)

        ' A Nothing item selects the resource keyed by NullTemplate. Any other item uses
        ' ContentTemplate.
        If item Is Nothing Then
            ' FindResource searches up the element tree and then the application resources,
            ' and throws if the key is not found. TryCast returns Nothing when the resource
            ' found is not a DataTemplate.
            Return TryCast(frameworkElement.FindResource(Me.NullTemplate), DataTemplate)
        Else
            Return TryCast(frameworkElement.FindResource(Me.ContentTemplate), DataTemplate)
        End If


    End Function

    ''' <summary>
    ''' Gets or sets the null template
    ''' </summary>
    ''' <value>The null template identifier.</value>
    ''' <remarks></remarks>
    Public Property NullTemplate() As String
        Get
            Return _NullTemplate
        End Get
        Set(ByVal value As String)
            _NullTemplate = value
        End Set
    End Property
    ''' <summary>
    ''' The keys are strings, so the templates must be declared with a matching string x:Key.
    ''' </summary>
    Private _NullTemplate As String

    ''' <summary>
    ''' Gets or sets the content template
    ''' </summary>
    ''' <value>The content template id.</value>
    ''' <remarks></remarks>
    Public Property ContentTemplate() As String
        Get
            Return _ContentTemplate
        End Get
        Set(ByVal value As String)
            _ContentTemplate = value
        End Set
    End Property
    Private _ContentTemplate As String

End Class
