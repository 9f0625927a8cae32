Imports SolbeLia.Library

Namespace SolbeLia.ObveVik.Mockup
    ''' <summary>
    ''' Feed item announcing a new value for one parameter. The id and value are kept exactly as
    ''' passed.
    ''' </summary>
    Public Class ParameterValueChangedFeed
        Inherits FeedBase

        Private _parameterId As String
        Private _parameterValue As String

        ''' <summary>
        ''' Create a new instance of the <see cref="ParameterValueChangedFeed" /> class.
        ''' </summary>
        ''' <param name="message">The text describing the feed item.</param>
        ''' <param name="source">The object that created the feed item.</param>
        ''' <param name="parameterId">The id of the parameter whose value has changed.</param>
        ''' <param name="parameterValue">the new value of the parameter.</param>
        Sub New(ByVal message As String, ByVal source As Object, ByVal parameterId As String, ByVal parameterValue As String)
            MyBase.New(message, source)
            ' Neither argument is checked, so ParameterId or ParameterValue may be Nothing.
            _parameterId = parameterId
            _parameterValue = parameterValue
        End Sub

        Public ReadOnly Property ParameterId As String
            Get
                Return _parameterId
            End Get
        End Property

        Public ReadOnly Property ParameterValue As String
            Get
                Return _parameterValue
            End Get
        End Property

    End Class
End Namespace
