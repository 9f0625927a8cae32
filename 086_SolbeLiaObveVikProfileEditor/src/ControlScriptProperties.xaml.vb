' Builds the list of script actions this panel offers from the profile held by its ProfileEditor
' data context. Each DataContext change re-reads the profile's script XML and publishes a Name/Id
' list through the ScriptActions dependency property. That list can be limited to Background
' actions, but the flag is read only during that rebuild, so it must be set before the data
' context arrives.
Imports <xmlns:sh="http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd">

Public Class ScriptActionsPanel

#Region "Member properties"

    ''' <summary>
    ''' Read only by UpdateScriptActions, so changing it later does not rebuild the current list.
    ''' </summary>
    Private _onlyActionsWithBackgroundMode As Boolean


#End Region

#Region "Public properties"

    ''' <summary>
    ''' Limits the action list to only those actions which support the Background invocation mode.
    ''' </summary>
    Public Property OnlyActionsWithBackgroundMode() As Boolean
        Get
            Return _onlyActionsWithBackgroundMode
        End Get
        Set(ByVal value As Boolean)
            _onlyActionsWithBackgroundMode = value
        End Set
    End Property

    Public ReadOnly Property Editor() As ProfileEditor
        Get
            ' Nothing when DataContext is absent or is not a ProfileEditor, and
            ' UpdateScriptActions then clears the list.
            Return TryCast(DataContext, ProfileEditor)
        End Get
    End Property

#End Region

#Region "DependencyProperties"

    ''' <summary>
    ''' Only UpdateScriptActions sets this; the wrapper below has no setter.
    ''' </summary>
    Public Shared ReadOnly ScriptActionsProperty As DependencyProperty = _
        DependencyProperty.Register("ScriptActions", _
                                    GetType(IEnumerable), GetType(ScriptActionsPanel), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property ScriptActions() As IEnumerable
        Get
            Return DirectCast(GetValue(ScriptActionsProperty), IEnumerable)
        End Get
    End Property

#End Region

#Region "Protected / Private methods"

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' Only DataContext changes trigger a rebuild; later edits to the script XML are not picked
        ' up until the context is reassigned.
        If e.Property Is FrameworkElement.DataContextProperty Then
            UpdateScriptActions()
        End If
    End Sub

    Private Sub UpdateScriptActions()

        If Editor Is Nothing Then

            SetValue(ScriptActionsProperty, Nothing)

        Else

            ' Precondition: the script must hold at least one sh:ScriptActionDefinitions element,
            ' since First throws InvalidOperationException on an empty sequence; only the first
            ' such element is read. The Background match is exact and case-sensitive, and a
            ' definition without the attribute is excluded.
            Dim allActions As IEnumerable(Of XElement) = From e In Editor.Profile.Script.<sh:ScriptActionDefinitions>.First.<sh:ScriptActionDefinition>
            Dim allBackgroundActions As IEnumerable(Of XElement) = From e In Editor.Profile.Script.<sh:ScriptActionDefinitions>.First.<sh:ScriptActionDefinition> _
                                                                                    Where e.@ScriptInvocationMode = "Background"
            Dim definitions As IEnumerable(Of XElement)
            If OnlyActionsWithBackgroundMode Then
                definitions = allBackgroundActions
            Else
                definitions = allActions
            End If

            Dim actions = _
             (From e In definitions _
              Select New With {.Name = e.@Name, .Id = e.@Id}).ToList
            ' A blank first entry lets a selector show no action; definitions A and B give
            ' ("",""), A, B.
            actions.Insert(0, New With {.Name = String.Empty, .Id = String.Empty})

            SetValue(ScriptActionsProperty, actions)


        End If

    End Sub

#End Region



End Class
