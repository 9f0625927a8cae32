Imports SolbeLia.Interfaces

''' <summary>
''' Command editor for the go to command.
''' </summary>
Public Class GotoCommandEditor
    Inherits TypedCommandEditorPresenter(Of Interfaces.Cad.GotoCommand)

    Private _commandSheetName As String
    ''' <summary>
    ''' Defaults to 0 until Activate copies the command's row number. No range check is made in this
    ''' editor.
    ''' </summary>
    Private _rowNumber As Integer


#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the command editor model.
    ''' </summary>
    ''' <param name="commandPresenter">Owner command presenter.</param>
    Public Sub New(ByVal commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)

    End Sub

#End Region

#Region " Properties "


    Public Property CommandSheetName() As String
        Get
            Return _commandSheetName
        End Get
        Set(ByVal value As String)
            _commandSheetName = value
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(CommandSheetName)))
        End Set
    End Property

    Public Property RowNumber() As Integer
        Get
            Return _rowNumber
        End Get
        Set(ByVal value As Integer)
            _rowNumber = value
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(RowNumber)))
        End Set
    End Property


#End Region
#Region " Command Overrides "

    ''' <summary>
    ''' Updates the command with the values currently set in the editor.
    ''' </summary>
    Protected Overrides Sub UpdateCommand()
        ' The base update runs first. The row number and sheet name are then copied independently
        ' onto the command.
        MyBase.UpdateCommand()
        Command.RowNumber = _rowNumber
        Command.CommandSheetName = _commandSheetName
    End Sub

    ''' <summary>
    ''' Activates the command editor model, reading or writing its data as requested.
    ''' </summary>
    ''' <param name="readDataFromModel">Specifies whether or not visible data should be
    ''' read from the underlying model.</param>
    Public Overrides Sub Activate(ByVal readDataFromModel As Boolean)
        ' After base activation, both fields are reloaded from the command whatever
        ' readDataFromModel says.
        MyBase.Activate(readDataFromModel)

        _commandSheetName = Command.CommandSheetName
        _rowNumber = Command.RowNumber

        ' The fields were assigned directly, not through the setters, so change notifications must
        ' be raised here.
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(CommandSheetName)))
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(RowNumber)))
    End Sub

#End Region
End Class
