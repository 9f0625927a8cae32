' Edits the script-related attributes of one XML element, supplied through SourceElement, using
' the ProfileEditor held as data context. Setting SourceElement refreshes the method-name and
' target-parameter lists, then copies the element's ScriptMethodName, ScriptParameter and
' ScriptTargetParameterRef attributes into matching dependency properties. Later changes to those
' properties are written back into the element, and a MethodName change also asks the editor's
' ScriptCompiler for that method's valid parameters. Every choice list is published through
' SetValue, so bindings see each rebuilt list.
Imports System.Xml.Linq
Imports SolbeLia.Scripting
Imports <xmlns:cad="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

Public Class ScriptActionProperties

#Region "Constructor"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Invocation modes come from the ScriptInvocationMode enum, so the list is filled once
        ' here rather than per element, one entry per enum member name.
        Dim scriptModeNames As String() = [Enum].GetNames(GetType(ScriptInvocationMode))
        SetValue(AvailableScriptInvocationModesProperty, scriptModeNames)

    End Sub

    Public ReadOnly Property Editor() As ProfileEditor
        Get
            Return TryCast(DataContext, ProfileEditor)
        End Get
    End Property

    Public ReadOnly Property AvailableScriptInvocationModes() As String()
        Get
            Return DirectCast(GetValue(AvailableScriptInvocationModesProperty), String())
        End Get
    End Property

#End Region

#Region "Dependency properties"

    Public Shared ReadOnly AvailableScriptInvocationModesProperty As DependencyProperty = _
        DependencyProperty.Register("AvailableScriptInvocationModes", GetType(String()), GetType(ScriptActionProperties), _
                                    New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Setting this is the entry point: OnPropertyChanged rebuilds the lists and loads the three
    ''' attribute-backed properties from the new element.
    ''' </summary>
    Public Shared ReadOnly SourceElementProperty As DependencyProperty = _
        DependencyProperty.Register("SourceElement", GetType(XElement), GetType(ScriptActionProperties), _
                                    New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Parameter and MethodName start as String.Empty and TargetParameterRef as Nothing; once an
    ''' element is loaded each holds that element's attribute text, or Nothing when the attribute is
    ''' absent.
    ''' </summary>
    Public Shared ReadOnly ParameterProperty As DependencyProperty = _
        DependencyProperty.Register("Parameter", GetType(String), GetType(ScriptActionProperties), _
                                    New FrameworkPropertyMetadata(String.Empty))

    Public Shared ReadOnly MethodNameProperty As DependencyProperty = _
       DependencyProperty.Register("MethodName", GetType(String), GetType(ScriptActionProperties), _
                                   New FrameworkPropertyMetadata(String.Empty))

    Public Shared ReadOnly AvailableMethodNamesProperty As DependencyProperty = _
        DependencyProperty.Register("AvailableMethodNames", GetType(String()), GetType(ScriptActionProperties), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly ValidParametersProperty As DependencyProperty = _
        DependencyProperty.Register("ValidParameters", GetType(String()), GetType(ScriptActionProperties), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly TargetParameterRefProperty As DependencyProperty = _
        DependencyProperty.Register("TargetParameterRef", GetType(String), GetType(ScriptActionProperties), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly ValidTargetParametersProperty As DependencyProperty = _
    DependencyProperty.Register("ValidTargetParameters", GetType(IEnumerable), GetType(ScriptActionProperties), _
                                New FrameworkPropertyMetadata(Nothing))


#End Region

#Region "Dependency property wrappers"

    Public Property SourceElement() As XElement
        Get
            Return DirectCast(GetValue(ScriptActionProperties.SourceElementProperty), XElement)
        End Get
        Set(ByVal value As XElement)
            SetValue(ScriptActionProperties.SourceElementProperty, value)
        End Set
    End Property

    Public Property Parameter() As String
        Get
            Return CStr(GetValue(ScriptActionProperties.ParameterProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ScriptActionProperties.ParameterProperty, value)
        End Set
    End Property


    Public Property MethodName() As String
        Get
            Return CStr(GetValue(ScriptActionProperties.MethodNameProperty))
        End Get
        Set(ByVal value As String)
            SetValue(MethodNameProperty, value)
        End Set
    End Property

    Public ReadOnly Property AvailableMethodNames() As String()
        Get
            Return DirectCast(GetValue(AvailableMethodNamesProperty), String())
        End Get
    End Property


    Public ReadOnly Property ValidParameters() As String()
        Get
            Return DirectCast(GetValue(ScriptActionProperties.ValidParametersProperty), String())
        End Get

    End Property

    Public Property TargetParameterRef() As String
        Get
            Return CStr(GetValue(ScriptActionProperties.TargetParameterRefProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ScriptActionProperties.TargetParameterRefProperty, value)
        End Set
    End Property


    Public ReadOnly Property ValidTargetParameters() As IEnumerable
        Get
            Return DirectCast(GetValue(ValidTargetParametersProperty), IEnumerable)
        End Get

    End Property


#End Region

#Region "Overridden methods"

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If (e.Property Is ScriptActionProperties.SourceElementProperty) Then
            ' The lists are refreshed before the attributes are copied, so when MethodName is set
            ' below, the available method names already match the current context.
            UpdateAvailableMethodNames()
            UpdateAvailableParameters()

            ' When SourceElement is cleared, the three properties keep their previous values.
            If Not (e.NewValue Is Nothing) Then
                ' SourceElement already holds the new element here, so the write-back fired by
                ' each assignment goes to the new element and stores the value just read. If the
                ' value equals the current MethodName, no change fires and UpdateValidParameters
                ' is not rerun, which is fine because the method is the same.
                Me.MethodName = Me.SourceElement.@ScriptMethodName
                Me.Parameter = Me.SourceElement.@ScriptParameter
                Me.TargetParameterRef = Me.SourceElement.@ScriptTargetParameterRef
            End If
        End If

        If (e.Property Is MethodNameProperty) Then

            ' Runs on every MethodName change, including the load from a new SourceElement, so the
            ' valid parameter list follows the selected method.
            UpdateValidParameters()

            If (Not Me.SourceElement Is Nothing) Then

                Dim methodNameAttribute As XAttribute = Me.SourceElement.Attribute("ScriptMethodName")
                ' Only an existing attribute is updated; a missing ScriptMethodName is never
                ' created, so such an edit stays in this control. The two blocks below follow the
                ' same rule.
                If (Not methodNameAttribute Is Nothing) Then
                    methodNameAttribute.Value = CStr(e.NewValue)
                End If

            End If
        End If

        If e.Property Is ParameterProperty Then
            If (Not Me.SourceElement Is Nothing) Then
                Dim parameterNameAttribute As XAttribute = Me.SourceElement.Attribute("ScriptParameter")
                If (Not parameterNameAttribute Is Nothing) Then
                    parameterNameAttribute.Value = CStr(e.NewValue)
                End If
            End If
        End If

        If e.Property Is TargetParameterRefProperty Then
            If (Not Me.SourceElement Is Nothing) Then
                Dim targetParameterrefAttribute As XAttribute = Me.SourceElement.Attribute("ScriptTargetParameterRef")
                If (Not targetParameterrefAttribute Is Nothing) Then
                    targetParameterrefAttribute.Value = CStr(e.NewValue)
                End If
            End If

        End If

    End Sub

#End Region

#Region "Private methods"

    Public ReadOnly Property ScriptCompiler() As ScriptCompiler
        Get
            ' With no data context there is no compiler, and both list updaters then publish
            ' Nothing.
            If Me.DataContext Is Nothing Then Return Nothing

            ' A non-Nothing DataContext must be a ProfileEditor here: DirectCast throws
            ' InvalidCastException for any other type, unlike the TryCast in Editor.
            Return DirectCast(DataContext, ProfileEditor).ScriptCompiler
        End Get

    End Property


    Private Sub UpdateAvailableParameters()

        If SourceElement Is Nothing Then
            SetValue(ValidTargetParametersProperty, Nothing)
        Else

            ' The element's own Id and the parameter it refers to through ParameterRef are
            ' excluded, so neither can be chosen as the target; empty or missing attributes add
            ' nothing.
            Dim exclusions As List(Of String) = New List(Of String)
            ''exclude the current parameter
            If Not String.IsNullOrEmpty(SourceElement.@Id) Then
                exclusions.Add(SourceElement.@Id)
            End If

            If Not String.IsNullOrEmpty(SourceElement.@ParameterRef) Then
                exclusions.Add(SourceElement.@ParameterRef)
            End If

            ' The descendant axis finds ParameterDefinition elements at any depth below
            ' ParameterDefinitions, not just direct children.
            Dim allParameters As IEnumerable(Of XElement) = From e In Editor.Profile.ParameterDefinitions...<cad:ParameterDefinition>

            Dim vals = From e In allParameters _
                 Where Not exclusions.Contains(e.@Id) _
                 Select New With {.Name = String.Format("{0} / {1}", e.Parent.@Name, e.@Name), .Id = e.@Id}

            ' vals is a deferred query stored unevaluated, so it is re-run against the current XML
            ' each time a binding enumerates it. A parameter named Width whose parent is named
            ' Door is listed as "Door / Width" with its Id.
            SetValue(ValidTargetParametersProperty, vals)
        End If
    End Sub

    Private Sub UpdateAvailableMethodNames()
        Dim methodNames As String() = Nothing
        If Not ScriptCompiler Is Nothing Then
            ' Without a compiler the list stays Nothing, so bound selectors show no method names.
            methodNames = ScriptCompiler.GetAvailableMethodNames()
        End If

        SetValue(AvailableMethodNamesProperty, methodNames)
    End Sub

    Private Sub UpdateValidParameters()
        Dim parameterNames As String() = Nothing

        If Not ScriptCompiler Is Nothing Then
            ' The compiler is asked with whatever MethodName holds at this moment, including
            ' String.Empty or Nothing.
            parameterNames = ScriptCompiler.GetValidParametersFor(MethodName)
        End If

        SetValue(ValidParametersProperty, parameterNames)
    End Sub

#End Region

End Class
