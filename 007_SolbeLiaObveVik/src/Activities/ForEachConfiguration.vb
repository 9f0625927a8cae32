' Runs the HandleConfiguration delegate once for each configuration of the input document. Each
' run receives a DocumentConfiguration that carries only the configuration's name, together with a
' running index. Execute projects the configurations, keeps their enumerator and a counter in
' implementation variables, and calls EnumerateNext. EnumerateNext is the delegate's completion
' callback, so it advances one configuration per handler run.
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
    ''' <summary>
    ''' Both argument property names are used through NameOf when scheduling, so renaming a property
    ''' keeps the argument keys in step.
    ''' </summary>
    Public Class ConfigurationDelegate
        Inherits ActivityDelegate
        Public Property Configuration As DelegateInArgument(Of IConfiguration)
        Public Property Index As DelegateInArgument(Of Integer)
    End Class
    ''' <summary>
    ''' Keeps only the configuration name, and this code leaves ValueSource at its default.
    ''' </summary>
    Public Class DocumentConfiguration
        Implements IConfiguration

        Private _name As String
        Sub New(name As String)
            _name = name
        End Sub
        Public ReadOnly Property Name As String Implements IConfiguration.Name
            Get
                Return _name
            End Get
        End Property

        Public Property ValueSource As VariableValueSource Implements Api.IVariableSource.ValueSource

    End Class

    <Api.ActivityGroup("Interact with Documents")>
    <ToolboxBitmap(GetType(ForEachConfiguration), "Refresh_32x32.png")>
    Public Class ForEachConfiguration
        Inherits DocumentActivity

        ''' <summary>
        ''' Gets or sets the delegate..
        ''' </summary>
        <Browsable(False)>
        Public Property HandleConfiguration As New ConfigurationDelegate

        ''' <summary>
        ''' Metadata caching.
        ''' </summary>
        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(_enumerator)
            metadata.AddImplementationVariable(_index)
        End Sub
        ''' <summary>
        ''' Executes the activity.
        ''' </summary>
        ''' <param name="context">The execution context.</param>
        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)
            Dim cw = Me.GetObveVik(context)

            Dim documentReference As DocumentReference = Me.Document.Get(context)
            If documentReference Is Nothing Then
                Throw New ArgumentException("Failed to enumerate configurations: Document is not set.")
            ElseIf Me.HandleConfiguration Is Nothing OrElse Me.HandleConfiguration.Handler Is Nothing Then
                ' A missing handler is not an error: the activity completes without enumerating.
                Me.OnCompleted(context, Nothing)
                Return
            End If
            Dim configurations = documentReference.Document.Configurations.Values
            ' Select is lazy, so each DocumentConfiguration is created only when the enumerator
            ' reaches it.
            Dim obveVikConfigurations = configurations.Select(Function(dc) New DocumentConfiguration(dc.Name))

            _enumerator.Set(context, obveVikConfigurations.GetEnumerator)
            ' The counter starts at 0 and is raised before each handler call.
            _index.Set(context, 0)
            EnumerateNext(context, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Enumerates the configurations.
        ''' </summary>
        ''' <param name="context">The execution context.</param>
        ''' <param name="activity">The completion activity instance.</param>
        ''' <param name="output">The completion output.</param>
        Private Sub EnumerateNext(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
            Dim e = _enumerator.Get(context)

            ' Cancellation is checked before advancing, so a cancel stops the loop between
            ' configurations and completes the activity.
            If Not IsCancellationRequested(context) AndAlso e.MoveNext Then
                Dim configuration = e.Current
                Dim index = _index.Get(context)
                ' Because the increment comes first, the first configuration gets Index 1, the
                ' second gets 2, and so on.
                _index.Set(context, index + 1)
                Dim arguments As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                arguments.Add(NameOf(ConfigurationDelegate.Configuration), configuration)
                arguments.Add(NameOf(ConfigurationDelegate.Index), _index.Get(context))
                context.ScheduleDelegate(Me.HandleConfiguration, arguments, AddressOf Me.EnumerateNext, Nothing)
            Else
                Me.OnCompleted(context)
            End If
        End Sub

        Private _enumerator As New Variable(Of IEnumerator(Of Api.IConfiguration))
        ''' <summary>
        ''' Counts the configurations handed to the delegate. It is kept in workflow state so it
        ''' survives between callbacks.
        ''' </summary>
        Private _index As New Variable(Of Integer)
    End Class
End Namespace
