''' <summary>
''' Is a <see cref="ComponentProcessor">ComponentProcessor</see> to
''' check or uncheck child components.
''' </summary>
Public Class CheckChildComponentsProcessor
    Inherits ComponentProcessor

    Private _mode As CheckChildComponentsProcessorMode

    Public Sub New()
        ' The base constructor builds a fresh definition element for this type. Mode starts at the
        ' enum's zero value, so every flag test below fails until Mode is assigned.
        MyBase.New(GetType(CheckChildComponentsProcessor))
    End Sub

    ''' <summary>
    ''' Gets or sets the <see cref="CheckChildComponentsProcessorMode">CheckChildComponentsProcessorMode</see>
    ''' of this <see cref="CheckChildComponentsProcessor">processor</see>.
    ''' </summary>
    ''' <value>
    ''' One of the <see cref="CheckChildComponentsProcessorMode">CheckChildComponentsProcessorMode</see> values.
    ''' </value>
    Public Property Mode() As CheckChildComponentsProcessorMode
        Get
            Return _mode
        End Get

        Set(ByVal value As CheckChildComponentsProcessorMode)
            _mode = value
        End Set
    End Property

    Protected Overrides Function ShouldProcessChildComponents(ByVal component As Component) As Boolean
        Dim result As Boolean = False

        ' Whether children are visited depends only on the ChildComponents flag. The base class's
        ' RecurseChildComponents attribute is ignored here.
        If (_mode And CheckChildComponentsProcessorMode.ChildComponents) > 0 Then
            result = True
        End If

        Return result
    End Function

    Protected Overrides Sub PostProcessComponent(ByVal component As Component)
        MyBase.PostProcessComponent(component)

        DoCheck(component)

        ' The root is post-processed last, after all its children. At that point, and only if
        ' ParentComponents is set, each ancestor above the root is checked or unchecked too, up to
        ' the component with no parent.
        If component Is RootComponent AndAlso _
           (_mode And CheckChildComponentsProcessorMode.ParentComponents) > 0 Then
            Dim parent As Component = component.ParentComponent
            Do Until parent Is Nothing
                DoCheck(parent)
                parent = parent.ParentComponent
            Loop
        End If
    End Sub

    Private Sub DoCheck(ByVal component As Component)
        If (_mode And CheckChildComponentsProcessorMode.Check) > 0 Then
            SetIsChecked(component.Data, True)
        End If

        ' If both Check and Uncheck are set, Uncheck runs second and wins. The component ends up
        ' unchecked.
        If (_mode And CheckChildComponentsProcessorMode.Uncheck) > 0 Then
            SetIsChecked(component.Data, False)
        End If
    End Sub

End Class
