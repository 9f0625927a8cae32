Imports System.Windows.Markup

''' <summary>
''' Markup extension that provides a <see cref="ViewConverter"/>. The converter will load a view based upon
''' the provided presenter.
''' </summary>
Public Class ViewConverterExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(filter As String)
        ' The filter is passed unchanged to every converter this extension creates.
        _filter = filter
    End Sub

    ''' <summary>
    ''' Gets/sets the filter to apply. Filters can (for example) be defined to distinguish different chapters for creating generic views.
    ''' </summary>
    <ConstructorArgument("filter")>
    Public Property Filter As String
        Get
            Return _filter
        End Get
        Set(value As String)
            _filter = value
        End Set
    End Property
    ''' <summary>
    ''' When no filter is given, this stays Nothing and the view factory receives Nothing as the
    ''' filter.
    ''' </summary>
    Private _filter As String

    ''' <summary>
    ''' Creates the provided value and can read attached objects if they are declared
    ''' </summary>
    ''' <param name="serviceProvider">Is the current service service provider.</param>
    ''' <returns>Return the associated view</returns>
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        'For the view it should always bind directly to it 
        Return New ViewConverter(_filter)
    End Function
End Class
