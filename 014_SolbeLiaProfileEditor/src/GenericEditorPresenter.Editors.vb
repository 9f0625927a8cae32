Imports System.ComponentModel
Imports SolbeLia.ObveVik

Partial Public Class GenericEditorPresenter(Of T As {ProfileSectionPresenter})

    Private _editors As List(Of ProfileSectionPropertyEditorPresenter)

    Friend Sub New(section As T, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Friend Sub New(section As T, editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean)
        MyBase.New(section, editorClosed, hideAdvancedSettings)
    End Sub

    Public Shadows ReadOnly Property SectionPresenter As T
        Get
            Return CType(MyBase.SectionPresenter, T)
        End Get
    End Property

    ''' <summary>
    ''' The property editors of the section, made once from its editable properties; a change of an
    ''' editor's value is raised as a change of the property of that name.
    ''' </summary>
    Private ReadOnly Property Editors As IEnumerable(Of ProfileSectionPropertyEditorPresenter)
        Get
            If _editors Is Nothing Then
                _editors = GetPropertyValueEditors(SectionPresenter.Section).ToList()
                For Each editor In _editors
                    AddHandler editor.Property.ValueChanged, AddressOf Property_ValueChanged
                Next
            End If
            Return _editors
        End Get
    End Property

    ''' <summary>
    ''' The editor of the named property, or Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(propertyName As String) As ProfileSectionPropertyEditorPresenter
        Get
            Return Editors.FirstOrDefault(Function(e) e.Property.PropertyInfo.Name = propertyName)
        End Get
    End Property

    Public Function TypedEditor(Of TValue)(propertyName As String) As ProfileSectionPropertyEditorPresenter(Of TValue)
        Return CType(Me(propertyName), ProfileSectionPropertyEditorPresenter(Of TValue))
    End Function

    ''' <summary>
    ''' Properties hidden in the editor get no editor.
    ''' </summary>
    Protected Overridable Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
        Return Not editor.Property.IsHiddenInEditor
    End Function

    Private Sub Property_ValueChanged(sender As Object, e As EventArgs)
        Dim changed = CType(sender, ProfileSectionProperty)
        OnPropertyChanged(New PropertyChangedEventArgs(changed.PropertyInfo.Name))
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If _editors IsNot Nothing Then
            For Each editor In _editors
                RemoveHandler editor.Property.ValueChanged, AddressOf Property_ValueChanged
                editor.Dispose()
            Next
            _editors = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
