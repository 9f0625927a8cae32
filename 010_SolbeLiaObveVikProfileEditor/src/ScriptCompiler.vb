Imports System.Windows
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Scripting
Imports SolbeLia.Scripting

''' <summary>
''' Compiles the profile's script element through a script host made from it. The host of the last
''' compile answers the script action panels (method names and their parameters), and its
''' compile errors are shown by the script editor.
''' </summary>
Public Class ScriptCompiler
    Inherits DependencyObject

    Private ReadOnly _editor As ProfileEditor
    Private _host As ScriptHost

    Public Shared ReadOnly ScriptProperty As DependencyProperty = _
        DependencyProperty.Register("Script", _
                                    GetType(XElement), _
                                    GetType(ScriptCompiler), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly CompileErrorsProperty As DependencyProperty = _
        DependencyProperty.Register("CompileErrors", _
                                    GetType(CompileErrorCollection), _
                                    GetType(ScriptCompiler), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public Sub New(ByVal editor As ProfileEditor)
        _editor = editor
    End Sub

    Public Property Script() As XElement
        Get
            Return DirectCast(GetValue(ScriptProperty), XElement)
        End Get
        Set(ByVal value As XElement)
            SetValue(ScriptProperty, value)
        End Set
    End Property

    Public ReadOnly Property CompileErrors() As CompileErrorCollection
        Get
            Return DirectCast(GetValue(CompileErrorsProperty), CompileErrorCollection)
        End Get
    End Property

    ''' <summary>
    ''' Relative code files are found in the profile's folder.
    ''' </summary>
    Public Sub CompileScript()
        _host = Nothing
        ClearValue(CompileErrorsProperty)
        If Script Is Nothing Then Return

        Dim host = DirectCast(ScriptHostFactory.CreateScriptHost(Script, _editor.Profile.DirectoryName), ScriptHost)
        host.Compile()
        _host = host
        SetValue(CompileErrorsProperty, host.CompileErrors)
    End Sub

    Public Function GetAvailableMethodNames() As String()
        If _host Is Nothing Then Return New String() {}
        Return (From m In _host.Methods Select m.Name).ToArray()
    End Function

    Public Function GetValidParametersFor(ByVal methodName As String) As String()
        If _host Is Nothing Then Return New String() {}
        Return (From m In _host.Methods Where m.Name = methodName
                From p In m.Parameters Select p.Name).ToArray()
    End Function

    ''' <summary>
    ''' Another script makes the last compile stale.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is ScriptProperty Then
            _host = Nothing
            SetValue(CompileErrorsProperty, Nothing)
        End If
    End Sub

End Class
