Imports System.IO
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

''' <summary>
''' Edits one property of a section in a generic editor.
''' </summary>
Public MustInherit Class ProfileSectionPropertyEditorPresenter
    Inherits PresenterBase

    Private ReadOnly _editor As EditorPresenter
    Private ReadOnly _property As ProfileSectionProperty
    Private ReadOnly _weight As Integer

    Protected Sub New(editor As EditorPresenter, [property] As ProfileSectionProperty, weight As Integer)
        MyBase.New(editor.ServiceContainer)
        _editor = editor
        _property = [property]
        _weight = weight
    End Sub

    Public ReadOnly Property Editor As EditorPresenter
        Get
            Return _editor
        End Get
    End Property

    Public ReadOnly Property [Property] As ProfileSectionProperty
        Get
            Return _property
        End Get
    End Property

    Public ReadOnly Property Weight As Integer
        Get
            Return _weight
        End Get
    End Property

    ''' <summary>
    ''' The property's value as text.
    ''' </summary>
    Public Property Value As String
        Get
            Return _property.Value
        End Get
        Set(value As String)
            If _property.Value <> value Then
                _property.Value = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Me.Value)))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The property's expression, which may hold settings and environment variables.
    ''' </summary>
    Public Property Expression As String
        Get
            Return _property.Expression
        End Get
        Set(value As String)
            If _property.Expression <> value Then
                _property.Expression = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Expression)))
            End If
        End Set
    End Property

    Public ReadOnly Property PotentialValues As IEnumerable(Of Object)
        Get
            Return _editor.GetPoentialValuesFor(Me)
        End Get
    End Property

    ''' <summary>
    ''' A property whose value may be linked to a feature setting.
    ''' </summary>
    Public Overridable ReadOnly Property CanBeLinked As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Tells the view that the value and the potential values may have changed.
    ''' </summary>
    Public Sub Update()
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Value)))
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(PotentialValues)))
    End Sub

End Class

''' <summary>
''' Edits a property of type T.
''' </summary>
Public Class ProfileSectionPropertyEditorPresenter(Of T)
    Inherits ProfileSectionPropertyEditorPresenter

    Friend Sub New(editor As EditorPresenter, [property] As TypedProfileSectionProperty(Of T), weight As Integer)
        MyBase.New(editor, [property], weight)
    End Sub

    ''' <summary>
    ''' Edits the section's property of the given name.
    ''' </summary>
    Friend Sub New(editor As EditorPresenter, name As String, weight As Integer)
        MyBase.New(editor, editor.SectionPresenter.Section.Property(name), weight)
    End Sub

    Public Property TypedValue As T
        Get
            Return CType(MyBase.Property, TypedProfileSectionProperty(Of T)).TypedValue
        End Get
        Set(value As T)
            CType(MyBase.Property, TypedProfileSectionProperty(Of T)).TypedValue = value
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(TypedValue)))
        End Set
    End Property

End Class

Public Class ProfileSectionPropertyStringEditorPresenter
    Inherits ProfileSectionPropertyEditorPresenter(Of String)

    Friend Sub New(editor As EditorPresenter, [property] As TypedProfileSectionProperty(Of String), weight As Integer, isMultiline As Boolean)
        MyBase.New(editor, [property], weight)
    End Sub

End Class

Public Class ProfileSectionPropertyDirectoryInfoEditorPresenter
    Inherits ProfileSectionPropertyEditorPresenter(Of DirectoryInfo)

    Friend Sub New(editor As EditorPresenter, [property] As TypedProfileSectionProperty(Of DirectoryInfo), weight As Integer)
        MyBase.New(editor, [property], weight)
    End Sub

End Class

Public Class ProfileSectionPropertyFileInfoEditorPresenter
    Inherits ProfileSectionPropertyEditorPresenter(Of FileInfo)

    Friend Sub New(editor As EditorPresenter, [property] As TypedProfileSectionProperty(Of FileInfo), weight As Integer)
        MyBase.New(editor, [property], weight)
    End Sub

End Class

Public Class ProfileSectionPropertyReferenceEditorPresenter(Of T As ProfileSection)
    Inherits ProfileSectionPropertyEditorPresenter(Of T)

    Friend Sub New(editor As EditorPresenter, [property] As ProfileSectionReferenceProperty(Of T), weight As Integer)
        MyBase.New(editor, [property], weight)
    End Sub

End Class

Public Class ProfileSectionActivityReferenceEditorPresenter(Of T As ActivitySection)
    Inherits ProfileSectionPropertyReferenceEditorPresenter(Of T)

    Friend Sub New(editor As EditorPresenter, [property] As ProfileSectionReferenceProperty(Of T), weight As Integer)
        MyBase.New(editor, [property], weight)
    End Sub

End Class
