Imports SolbeLia.Interfaces

''' <summary>
''' Editor for set range value command.
''' </summary>
Public Class SetRangeValueCommandEditor
    Inherits TypedCommandEditorPresenter(Of Interfaces.Cad.SetRangeValueCommand)

    Private _rangeName As String
    ''' <summary>
    ''' Typed as Object so any value type can be held. The editor passes it to the command as
    ''' is, without conversion.
    ''' </summary>
    Private _newValue As Object

#Region " Constructor "
    ''' <summary>
    ''' Initializes a new instance of the command editor model.
    ''' </summary>
    ''' <param name="commandPresenter">Owner command presenter.</param>
    Public Sub New(ByVal commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)

    End Sub
#End Region

#Region " Properties "

    Public Property RangeName() As String
        Get
            Return _rangeName
        End Get
        Set(ByVal value As String)
            _rangeName = value
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(RangeName)))
        End Set
    End Property


    Public Property NewValue() As Object
        Get
            Return _newValue
        End Get
        Set(ByVal value As Object)
            _newValue = value
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(NewValue)))
        End Set
    End Property


#End Region
#Region " Command Overrides "

    ''' <summary>
    ''' Updates the command with the values currently set in the editor.
    ''' </summary>
    Protected Overrides Sub UpdateCommand()
        ' The base update runs first, then the range name and value are copied onto the
        ' command.
        MyBase.UpdateCommand()
        Command.RangeName = _rangeName
        Command.NewValue = _newValue
    End Sub

    ''' <summary>
    ''' Activates the command editor model, reading or writing its data as requested.
    ''' </summary>
    ''' <param name="readDataFromModel">Specifies whether or not visible data should be
    ''' read from the underlying model.</param>
    Public Overrides Sub Activate(ByVal readDataFromModel As Boolean)
        ' After base activation, the fields are reloaded from the command whatever
        ' readDataFromModel says.
        MyBase.Activate(readDataFromModel)

        _rangeName = Command.RangeName
        _newValue = Command.NewValue

        ' The fields above were set directly, bypassing the property setters, so bound views
        ' are notified here for both.
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(RangeName)))
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(NewValue)))
    End Sub

#End Region

End Class
