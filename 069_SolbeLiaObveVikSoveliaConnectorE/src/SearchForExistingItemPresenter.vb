Imports SolbeLia.SoveliaConnector

''' <summary>
''' Finds an existing item by its DocID; the fields the user then changes are saved by checking the
''' item out and updating it.
''' </summary>
Public Class SearchForExistingItemPresenter
    Inherits CreateNewOrSearchPresenterBase

    Private _docId As String
    Private ReadOnly _searchCommand As Library.SimpleCommand
    Private ReadOnly _updateCommand As Library.SimpleCommand

    Public Sub New(mode As SoveliaConnectorMode)
        MyBase.New(mode)
        _searchCommand = New Library.SimpleCommand(ServiceContainer, Sub() mode.Execute(AddressOf Search)) With {.CanExecute = True}
        _updateCommand = New Library.SimpleCommand(ServiceContainer, Sub() mode.Execute(AddressOf Update))
    End Sub

    Public Property DocId As String
        Get
            Return _docId
        End Get
        Set(value As String)
            _docId = value
            OnPropertyChanged("DocId")
        End Set
    End Property

    Public ReadOnly Property SearchCommand As Library.SimpleCommand
        Get
            Return _searchCommand
        End Get
    End Property

    Public ReadOnly Property UpdateCommand As Library.SimpleCommand
        Get
            Return _updateCommand
        End Get
    End Property

    Private Sub Search()
        Dim found = SoveliaObject.FetchFromServer(New Dictionary(Of String, String) From {{"DocID", _docId}}, Mode.Connector.Services)
        ShowItem(found)
        _updateCommand.CanExecute = found IsNot Nothing
        Message = If(found Is Nothing, String.Format("No item {0} found.", _docId), Nothing)
    End Sub

    Private Sub Update()
        Dim services = Mode.Connector.Services
        If Not Item.Lock(services) Then
            Message = String.Format("Item {0} could not be checked out.", Item.DocId)
            Return
        End If
        Dim response = services.UpdateObject(SoveliaObjectRequest.Create(Item))
        If response.HttpCode = CInt(Net.HttpStatusCode.OK) Then
            Message = String.Format("Item {0} updated.", Item.DocId)
        Else
            Message = response.ServerErrorMessage
        End If
    End Sub

End Class
