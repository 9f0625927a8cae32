' Pairs an image variable type with its editor. The editor keeps seven working settings;
' RevertChanges copies them from the section and CommitChanges copies them back. Each setter acts
' only when the value really changes, marking the presenter changed and raising PropertyChanged.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class ImageVariableTypePresenter
    Inherits VariableTypePresenter(Of ImageVariableTypeSection)

    ''' <summary>
    ''' This starts from a new, empty ImageVariableTypeSection and borrows the section presenter's
    ''' service container.
    ''' </summary>
    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New ImageVariableTypeSection)
    End Sub

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As ImageVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

    ''' <summary>
    ''' Each call returns a new editor bound to this presenter.
    ''' </summary>
    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New ImageVariableTypeEditorPresenter(Me, parent)
    End Function

End Class

Public Class ImageVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of ImageVariableTypeSection)

    ''' <summary>
    ''' These fields hold the unsaved edits. The section itself is untouched until CommitChanges.
    ''' </summary>
    Private _showHeader As Boolean
    Private _useConstantValue As Boolean
    Private _value As String
    Private _fileNameFormat As String
    Private _width As Double
    Private _height As Double
    Private _horizontalAlignment As HorizontalAlignment

    Friend Sub New(variableType As ImageVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

    Public Property ShowHeader As Boolean
        Get
            Return _showHeader
        End Get
        Set
            ' Setting the current value again does nothing, so an echo from a binding neither
            ' marks changes nor raises a notification.
            If _showHeader <> value Then
                _showHeader = value
                UserMadeChanges()
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ShowHeader"))
            End If
        End Set
    End Property

    Public Property UseConstantValue As Boolean
        Get
            Return _useConstantValue
        End Get
        Set
            If _useConstantValue <> value Then
                _useConstantValue = value
                UserMadeChanges()
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("UseConstantValue"))
            End If
        End Set
    End Property

    Public Property Value As String
        Get
            Return _value
        End Get
        Set
            ' VB string comparison treats Nothing and "" as equal. If _value is Nothing, setting
            ' "" is ignored and _value stays Nothing.
            If _value <> value Then
                _value = value
                UserMadeChanges()
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
            End If
        End Set
    End Property

    Public Property FileNameFormat As String
        Get
            Return _fileNameFormat
        End Get
        Set
            If _fileNameFormat <> value Then
                _fileNameFormat = value
                UserMadeChanges()
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("FileNameFormat"))
            End If
        End Set
    End Property
    Public Property Width As Double
        Get
            Return _width
        End Get
        Set
            ' Double comparison is exact. For example, setting 10.0 when the width is already 10.0
            ' is ignored, while any change to 10.0000001 is recorded.
            If _width <> value Then
                _width = value
                UserMadeChanges()
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Width"))
            End If
        End Set
    End Property
    Public Property Height As Double
        Get
            Return _height
        End Get
        Set
            If _height <> value Then
                _height = value
                UserMadeChanges()
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Height"))
            End If
        End Set
    End Property

    Public ReadOnly Property HorizontalAlignments() As IEnumerable(Of HorizontalAlignment)
        Get
            ' Every read builds a new sequence of all HorizontalAlignment members for the editor
            ' to offer as choices.
            Return [Enum].GetValues(GetType(HorizontalAlignment)).Cast(Of HorizontalAlignment)()
        End Get
    End Property

    Public Property HorizontalAlignment() As HorizontalAlignment
        Get
            Return _horizontalAlignment
        End Get
        Set
            If _horizontalAlignment <> value Then
                _horizontalAlignment = value
                UserMadeChanges()
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("HorizontalAlignment"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The base commit runs first, and then all seven buffered settings are copied onto the section
    ''' at once.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        With VariableTypePresenter.VariableType
            .ShowHeader = _showHeader
            .UseConstantValue = _useConstantValue
            .Value = _value
            .FileNameFormat = _fileNameFormat
            .Width = _width
            .Height = _height
            .HorizontalAlignment = _horizontalAlignment
        End With
    End Sub

    ''' <summary>
    ''' This reloads all seven fields from the section. It goes around the setters, so this override
    ''' itself raises no change notifications and does not mark changes.
    ''' </summary>
    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        With VariableTypePresenter.VariableType
            _showHeader = .ShowHeader
            _useConstantValue = .UseConstantValue
            _value = .Value
            _fileNameFormat = .FileNameFormat
            _width = .Width
            _height = .Height
            _horizontalAlignment = .HorizontalAlignment
        End With

    End Sub
End Class
