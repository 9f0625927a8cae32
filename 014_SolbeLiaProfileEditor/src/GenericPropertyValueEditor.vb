' Base class for an editor bound to one reflected property of a section or variable target. The
' constructor turns the PropertyInfo name into the matching ProfileSectionProperty. Edits go into
' the Expression setter, which calls UserMadeChanges. That either commits at once or leaves the
' text pending, depending on the owning editor. CommitChanges and RevertChanges move the text
' between the pending field and the underlying property in opposite directions.
Imports System.IO
Imports System.Reflection
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Public MustInherit Class GenericPropertyValueEditor
    Inherits PresenterBase

    Private _property As ProfileSectionProperty
    Private _source As Object
    Private _editor As EditorPresenter
    Private _propertyInfo As PropertyInfo
    Private _expression As String

    Protected Sub New(editor As EditorPresenter, source As Object, prop As PropertyInfo)
        MyBase.New(editor.ServiceContainer)

        _editor = editor
        _propertyInfo = prop
        _source = source

        ' The property is looked up by the reflected member's name. Only ProfileSection and
        ' VariableTargetType sources are accepted; any other type throws here.
        If TypeOf source Is ProfileSection Then
            _property = DirectCast(source, ProfileSection).Property(_propertyInfo.Name)
        ElseIf TypeOf source Is VariableTargetType Then
            _property = DirectCast(source, VariableTargetType).Property(_propertyInfo.Name)
        Else
            Throw New InvalidOperationException($"Unsupported source object type: {source.GetType().Name}")
        End If
    End Sub

    Public ReadOnly Property [Property] As ProfileSectionProperty
        Get
            Return _property
        End Get
    End Property

    Protected ReadOnly Property Source As Object
        Get
            Return _source
        End Get
    End Property

    Protected ReadOnly Property Editor As EditorPresenter
        Get
            Return _editor
        End Get
    End Property

    Public ReadOnly Property PropertyInfo As PropertyInfo
        Get
            Return _propertyInfo
        End Get
    End Property

    Public ReadOnly Property PropertyTypeName As String
        Get
            Return _propertyInfo.PropertyType.Name
        End Get
    End Property

    Public Overridable ReadOnly Property Header As String
        Get
            Return _propertyInfo.Name
        End Get
    End Property

    ''' <summary>
    ''' When the editor is created for a result, the edit stays only in _expression until
    ''' CommitChanges runs.
    ''' </summary>
    Protected Sub UserMadeChanges()
        If _editor.IsCreatedForResult Then
            ' Don't commit changes yet. 
            ' Wait for the user to save / close.
        Else
            ' Editor is live via the project file, so commit changes on every change. 
            CommitChanges()
        End If
    End Sub

    ''' <summary>
    ''' The setter returns early when the text is unchanged. VB string inequality treats Nothing and
    ''' "" as equal, so assigning "" to an unset Expression triggers nothing.
    ''' </summary>
    Public Property Expression As String
        Get
            Return _expression
        End Get
        Set(value As String)
            If _expression <> value Then
                ' Save value to field
                _expression = value

                ' Alert editor
                UserMadeChanges()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads from the underlying property, not from the pending Expression, so uncommitted edits do
    ''' not show here.
    ''' </summary>
    Public ReadOnly Property Value As String
        Get
            Return Me.Property.Value
        End Get
    End Property

    ''' <summary>
    ''' The editor is notified before Property.Expression is assigned the pending text.
    ''' </summary>
    Protected Overridable Sub CommitChanges()
        _editor.UserMadeChanges()
        [Property].Expression = _expression
    End Sub

    Protected Overridable Sub RevertChanges()
        ' Undo any changes the user might have made in the expression field
        _expression = [Property].Expression
    End Sub


End Class
