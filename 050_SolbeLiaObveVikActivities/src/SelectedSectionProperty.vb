Imports System.Activities.Presentation
Imports System.Activities.Presentation.Model
Imports System.ComponentModel

''' <summary>
''' The entry of a section pick list that creates a new section.
''' </summary>
Public Class CreateNewSection

    Friend Sub New(header As String)
        _header = header
    End Sub

    Public ReadOnly Property Header As String
        Get
            Return _header
        End Get
    End Property

    Private ReadOnly _header As String

End Class

''' <summary>
''' A pick list of profile sections of type T for one string argument of an activity, which holds
''' the Id of the chosen section. The sections are read each time the list is asked for; the
''' CreateNew entry is offered only when the list was given a way to create a section.
''' </summary>
Public Class SelectedSectionProperty(Of T As ProfileSection)
    Implements INotifyPropertyChanged

    Private ReadOnly _valueProperty As ModelProperty
    Private ReadOnly _getSections As Func(Of IEnumerable(Of T))
    Private ReadOnly _createSection As Func(Of CreateNewSection, T)
    Private ReadOnly _createSectionItem As Func(Of T, Internal.SelectedSection(Of T))
    Private ReadOnly _selectionChanged As Action
    Private ReadOnly _createNew As CreateNewSection

    Friend Sub New(valueProperty As ModelProperty,
                   getSections As Func(Of IEnumerable(Of T)),
                   createSection As Func(Of CreateNewSection, T),
                   createSectionItem As Func(Of T, Internal.SelectedSection(Of T)),
                   selectionChanged As Action,
                   createNew As CreateNewSection)
        _valueProperty = valueProperty
        _getSections = getSections
        _createSection = createSection
        _createSectionItem = createSectionItem
        _selectionChanged = selectionChanged
        _createNew = createNew
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The activity argument that holds the chosen section's Id.
    ''' </summary>
    Public ReadOnly Property ValueProperty As ModelProperty
        Get
            Return _valueProperty
        End Get
    End Property

    Public ReadOnly Property Items As IEnumerable(Of Object)
        Get
            Dim result As New List(Of Object)(_getSections().Select(Function(s) _createSectionItem(s)))
            If _createSection IsNot Nothing Then result.Add(_createNew)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Choosing CreateNew makes a new section and selects it.
    ''' </summary>
    Public Property SelectedItem As Object
        Get
            Dim id = TryCast(GetLiteral(_valueProperty), String)
            If String.IsNullOrEmpty(id) Then Return Nothing
            Return Items.OfType(Of Internal.SelectedSection(Of T)).FirstOrDefault(Function(i) i.Section.Id = id)
        End Get
        Set(value As Object)
            Dim section As T
            If value Is _createNew Then
                section = _createSection(_createNew)
            Else
                section = TryCast(value, Internal.SelectedSection(Of T))?.Section
            End If

            SetLiteral(_valueProperty, section?.Id)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Items)))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(SelectedItem)))
            _selectionChanged?.Invoke()
        End Set
    End Property

End Class

''' <summary>
''' Builds section pick lists over the arguments of an activity in the workflow designer.
''' </summary>
Public NotInheritable Class ActivityDesignerSelectedSectionProperty(Of T As ProfileSection)

    Private Sub New()
    End Sub

    Public Shared Function Create(serviceContainer As Interfaces.Application.IServiceContainer,
                                  activityDesigner As ActivityDesigner,
                                  getSections As Func(Of IEnumerable(Of T)),
                                  createSection As Func(Of CreateNewSection, T),
                                  createSectionItem As Func(Of T, Internal.SelectedSection(Of T)),
                                  propertyName As String,
                                  onSelectionChanged As Action) As SelectedSectionProperty(Of T)
        Dim translations = serviceContainer.GetService(Of Interfaces.Application.ITranslationProvider)()
        Dim createNew = New CreateNewSection(translations?.Translate("Modes.ProfileEditorMode.ProfileSections.SelectedSection.CreateNew"))
        Return New SelectedSectionProperty(Of T)(activityDesigner.ModelItem.Properties(propertyName),
                                                 getSections, createSection, createSectionItem, onSelectionChanged, createNew)
    End Function

End Class

Namespace Internal

    ''' <summary>
    ''' One section of a section pick list; its header is what getHeader gives for the section.
    ''' </summary>
    Public Class SelectedSection(Of T As ProfileSection)

        Private ReadOnly _section As T
        Private ReadOnly _getHeader As Func(Of T, String)

        Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As T, getHeader As Func(Of T, String))
            _section = section
            _getHeader = getHeader
        End Sub

        Public ReadOnly Property Section As T
            Get
                Return _section
            End Get
        End Property

        Public ReadOnly Property Header As String
            Get
                Return _getHeader(_section)
            End Get
        End Property

    End Class

End Namespace
