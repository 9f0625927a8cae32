Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' Base abstract class for implementing application sequencer.
    ''' </summary>
    Public MustInherit Class ApplicationSequencer
        Inherits ObservableBase(Of IFeed)
        Implements IApplicationSequencer

        Private ReadOnly _application As IApplication

        ''' <summary>
        ''' Initializes a new instance of <see cref="ApplicationSequencer"/>.
        ''' </summary>
        ''' <param name="application">The application.</param>
        Public Sub New(application As IApplication)
            _application = application
        End Sub

        ''' <summary>
        ''' Gets the application.
        ''' </summary>
        ''' <value>
        ''' The application.
        ''' </value>
        Public ReadOnly Property Application As IApplication Implements IApplicationSequencer.Application
            Get
                Return _application
            End Get
        End Property

        ''' <summary>
        ''' Convert parameters.
        ''' </summary>
        ''' <param name="parameters">Parameters.</param>
        ''' <returns>Converted parameters.</returns>
        Protected Overridable Function ConvertParameters(parameters As Dictionary(Of String, [Object])) As Dictionary(Of String, [Object])
            ' Result keys match ignoring case, so derived sequencers can read a value using any
            ' casing of a declared name.
            Dim comparer As StringComparer = StringComparer.OrdinalIgnoreCase
            Dim result As New Dictionary(Of String, Object)(comparer)
            ' Every declared parameter ends up in the result: converted, defaulted or rejected.
            ' Two declared names that differ only by case make the Add below throw
            ' ArgumentException.
            Dim requiredParameters() As ApplicationSequencerParameterInfo = GetRequiredParameters()
            For Each parameterInfo As ApplicationSequencerParameterInfo In requiredParameters
                Dim parameterValue As Object
                ' Presence is tested with the caller's own comparer. With a case-sensitive input,
                ' "WIDTH" does not satisfy a declared "Width". parameters must not be Nothing.
                If parameters.ContainsKey(parameterInfo.Name) Then
                    Try
                        ' A key that is present with a Nothing value is still converted rather
                        ' than defaulted. It stays Nothing for a reference type and throws
                        ' InvalidCastException for a value type. Values must implement
                        ' IConvertible unless they are already of the target type.
                        parameterValue = Convert.ChangeType(parameters(parameterInfo.Name), parameterInfo.ParameterType)
                    Catch e As InvalidCastException
                        ' Only InvalidCastException is wrapped. A FormatException, such as "abc"
                        ' to Int32, or an OverflowException, such as 3000000000 to Int32,
                        ' propagates unwrapped.
                        Throw New InvalidParameterTypeException(String.Format("Failed to cast parameter '{0}' value '{1}' to {2}.", parameterInfo.Name, parameters(parameterInfo.Name), parameterInfo.ParameterType), parameterInfo.Name, e)
                    End Try
                ElseIf parameterInfo.Mandatory Then
                    Throw New MandatoryParameterMissingException(String.Format("Missing mandatory parameter '{0}'.", parameterInfo.Name), parameterInfo.Name)
                Else
                    ' The default is stored as given, with no conversion to ParameterType.
                    parameterValue = parameterInfo.DefaultValue
                End If
                result.Add(parameterInfo.Name, parameterValue)
            Next

            ' Undeclared entries pass through unchanged so subclasses can read extras. Declared
            ' entries are never overwritten by their raw value. Because this check ignores case,
            ' an input key that differs from a declared name only by case is dropped, and among
            ' extras the first casing enumerated wins.
            For Each item As KeyValuePair(Of String, Object) In parameters
                If Not result.ContainsKey(item.Key) Then
                    result.Add(item.Key, item.Value)
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' Notifies the observer that application sequencing has completed.
        ''' </summary>
        Public Overridable Sub OnCompleted() Implements System.IObserver(Of SolbeLia.Interfaces.Application.IFeed).OnCompleted
            ' A sequencer both observes IFeed and is observable of IFeed. Each observer call here
            ' is passed straight to the matching base notify method, and an override that skips
            ' the base call stops that relay.
            Me.NotifyOnCompleted()
        End Sub

        ''' <summary>
        ''' Notifies the observer that application sequencing has encountered an error.
        ''' </summary>
        ''' <param name="ex">An exception.</param>
        Public Overridable Sub OnError(ex As Exception) Implements System.IObserver(Of SolbeLia.Interfaces.Application.IFeed).OnError
            Me.NotifyOnError(ex)
        End Sub

        ''' <summary>
        ''' Provides the observer with new application sequencing information.
        ''' </summary>
        ''' <param name="value">The current application sequencing information.</param>
        Public Overridable Sub OnNext(value As IFeed) Implements System.IObserver(Of SolbeLia.Interfaces.Application.IFeed).OnNext
            Me.NotifyOnNext(value)
        End Sub

        ''' <summary>
        ''' Cancels the application sequencing.
        ''' </summary>
        Public MustOverride Sub Cancel() Implements IApplicationSequencer.Cancel

        ''' <summary>
        ''' Initializes the application sequencer.
        ''' </summary>
        ''' <param name="parameters">A dictionary containing the required parameters.</param>
        Public MustOverride Sub Initialize(parameters As Dictionary(Of String, [Object])) Implements IApplicationSequencer.Initialize

        ''' <summary>
        ''' Starts the application.
        ''' </summary>
        Public MustOverride Sub Start() Implements IApplicationSequencer.Start

        ''' <summary>
        ''' Gets the required parameters of the application.
        ''' </summary>
        ''' <returns>An array of <see cref="ApplicationSequencerParameterInfo"/> containing the required parameters.</returns>
        Public MustOverride Function GetRequiredParameters() As ApplicationSequencerParameterInfo() Implements IApplicationSequencer.GetRequiredParameters

    End Class

    ''' <summary>
    ''' The exception that is thrown when an application sequencer parameter error occurs.
    ''' </summary>
    <Serializable()> _
    Public Class ApplicationSequencerParameterException
        Inherits Exception

        ''' <summary>
        ''' Both subclasses share this type, so catching it handles a missing and a mistyped
        ''' parameter alike. The name is the declared parameter name, not the caller's casing.
        ''' </summary>
        Private ReadOnly _parameterName As String


        ''' <summary>
        ''' Initializes a new instance of <see cref="ApplicationSequencerParameterException"/>.
        ''' </summary>
        ''' <param name="message">Error message.</param>
        ''' <param name="parameterName">The parameter name.</param>
        Public Sub New(message As String, parameterName As String)
            MyBase.New(message)
            _parameterName = parameterName
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="ApplicationSequencerParameterException"/>.
        ''' </summary>
        ''' <param name="message">Error message.</param>
        ''' <param name="parameterName">The parameter name.</param>
        ''' <param name="inner">Inner exception.</param>
        Public Sub New(message As String, parameterName As String, inner As Exception)
            MyBase.New(message, inner)
            _parameterName = parameterName
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="ApplicationSequencerParameterException"/>.
        ''' </summary>
        ''' <param name="info">The System.Runtime.Serialization.SerializationInfo object that holds the serialized
        ''' object data about the exception thrown.</param>
        ''' <param name="context">The System.Runtime.Serialization.StreamingContext object that contains contextual
        ''' information about the source or destination.</param>
        Public Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            _parameterName = info.GetString("ParameterName")
        End Sub

        ''' <summary>
        ''' Sets the serialization info with the exception data, including the parameter name.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The streaming context.</param>
        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("ParameterName", _parameterName)
        End Sub

        ''' <summary>
        ''' Gets the parameter name.
        ''' </summary>
        ''' <value>
        ''' The parameter name.
        ''' </value>
        Public ReadOnly Property ParameterName As String
            Get
                Return Me._parameterName
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The exception that is thrown when a mandatory parameter is missing.
    ''' </summary>
    <Serializable()> _
    Public Class MandatoryParameterMissingException
        Inherits ApplicationSequencerParameterException

        ''' <summary>
        ''' Initializes a new instance of <see cref="MandatoryParameterMissingException"/>.
        ''' </summary>
        ''' <param name="message">Error message.</param>
        ''' <param name="parameterName">The parameter name.</param>
        Public Sub New(message As String, parameterName As String)
            MyBase.New(message, parameterName)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="MandatoryParameterMissingException"/>.
        ''' </summary>
        ''' <param name="message">Error message.</param>
        ''' <param name="parameterName">The parameter name.</param>
        ''' <param name="inner">Inner exception.</param>
        Public Sub New(message As String, parameterName As String, inner As Exception)
            MyBase.New(message, parameterName, inner)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="MandatoryParameterMissingException"/>.
        ''' </summary>
        ''' <param name="info">The System.Runtime.Serialization.SerializationInfo object that holds the serialized
        ''' object data about the exception thrown.</param>
        ''' <param name="context">The System.Runtime.Serialization.StreamingContext object that contains contextual
        ''' information about the source or destination.</param>
        Public Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

    ''' <summary>
    ''' The exception that is thrown when an invalid parameter type is encountered.
    ''' </summary>
    <Serializable()> _
    Public Class InvalidParameterTypeException
        Inherits ApplicationSequencerParameterException

        ''' <summary>
        ''' Initializes a new instance of <see cref="InvalidParameterTypeException"/>.
        ''' </summary>
        ''' <param name="message">Error message.</param>
        ''' <param name="parameterName">The parameter name.</param>
        Public Sub New(message As String, parameterName As String)
            MyBase.New(message, parameterName)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="InvalidParameterTypeException"/>.
        ''' </summary>
        ''' <param name="message">Error message.</param>
        ''' <param name="parameterName">The parameter name.</param>
        ''' <param name="inner">Inner exception.</param>
        Public Sub New(message As String, parameterName As String, inner As Exception)
            MyBase.New(message, parameterName, inner)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="InvalidParameterTypeException"/>.
        ''' </summary>
        ''' <param name="info">The System.Runtime.Serialization.SerializationInfo object that holds the serialized
        ''' object data about the exception thrown.</param>
        ''' <param name="context">The System.Runtime.Serialization.StreamingContext object that contains contextual
        ''' information about the source or destination.</param>
        Public Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
