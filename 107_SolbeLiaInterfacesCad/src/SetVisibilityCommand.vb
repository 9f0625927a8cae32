' Carries one visibility flag for a named selection that may match components or drawing views.
' The selection name comes from SelectionCommand and is reported through EffectiveSelectionName
' after passing through ComponentSelectionName, while Value returns the flag as an object.
Imports System.Runtime.Serialization

''' <summary>
''' Sets the visibility state of multiple SolidWorks components
''' </summary>
<DataContract()>
<CommandType(CommandType.SetVisibility)>
<SelectionType(SelectionType.Component)>
<SelectionType(SelectionType.DrawingView)>
Public Class SetVisibilityCommand
    Inherits SelectionCommand

    Private _componentVisibility As Boolean

    Public Sub New()

        MyBase.New()

    End Sub

    ''' <summary>
    ''' Sets only the flag here; the base constructor handles the selection name.
    ''' </summary>
    Public Sub New(selectionName As String, visibility As Boolean)

        ' Invoke base class constructor
        MyBase.New(selectionName)

        ' Set members
        _componentVisibility = visibility

    End Sub

    ''' <summary>
    ''' Specifies whether the component(s) should be visible.
    ''' </summary>
    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.DisplayName("Component visibility")>
    <System.ComponentModel.Description("New value of component visibility.")>
    Public Property ComponentVisibility As Boolean
        Get
            Return _componentVisibility
        End Get
        Set(value As Boolean)
            _componentVisibility = value
        End Set
    End Property

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            ' Passes SelectionName through ComponentSelectionName instead of returning it
            ' unchanged.
            Return ComponentSelectionName(Me.SelectionName)
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return _componentVisibility
        End Get
    End Property

End Class
