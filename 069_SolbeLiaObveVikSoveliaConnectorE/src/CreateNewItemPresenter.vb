Imports SolbeLia.SoveliaConnector

''' <summary>
''' Creates a new item: the user picks a type from the type tree, the server prepares an item of
''' that type, the user fills in its fields and creates it.
''' </summary>
Public Class CreateNewItemPresenter
    Inherits CreateNewOrSearchPresenterBase

    Private ReadOnly _typeTree As TypeTreePresenter
    Private ReadOnly _createCommand As Library.SimpleCommand
    Private _selectedItemType As TypeTreeItemPresenter

    Public Sub New(mode As SoveliaConnectorMode)
        MyBase.New(mode)
        _typeTree = New TypeTreePresenter(ServiceContainer, mode.Connector.CachedSchema.TypeTreeSchema, mode.Connector.CachedResources.ParsedResources.ToDict())
        _createCommand = New Library.SimpleCommand(ServiceContainer, Sub() mode.Execute(AddressOf Create))
    End Sub

    Public ReadOnly Property TypeTree As TypeTreePresenter
        Get
            Return _typeTree
        End Get
    End Property

    ''' <summary>
    ''' Choosing a type that can be created prepares a new item of that type on the server.
    ''' </summary>
    Public Property SelectedItemType As TypeTreeItemPresenter
        Get
            Return _selectedItemType
        End Get
        Set(value As TypeTreeItemPresenter)
            _selectedItemType = value
            OnPropertyChanged("SelectedItemType")
            Mode.Execute(AddressOf Prepare)
        End Set
    End Property

    Public ReadOnly Property CreateCommand As Library.SimpleCommand
        Get
            Return _createCommand
        End Get
    End Property

    Private Sub Prepare()
        Dim request As SoveliaObjectRequest = Nothing
        If _selectedItemType IsNot Nothing Then
            request = SoveliaObjectRequest.CreatePrepareRequest(_selectedItemType.Type)
        End If
        If request Is Nothing Then
            ShowItem(Nothing)
        Else
            Dim prepared = Mode.Connector.Services.PrepareObject(request).Result.Result.Objects.FirstOrDefault()
            ' Every field of the type gets a place in the item, also those the server left out.
            For Each typeField In If(_selectedItemType.Type.Fields, {})
                prepared?.GetField(typeField.Name)
            Next
            ShowItem(prepared)
        End If
        _createCommand.CanExecute = Item IsNot Nothing
    End Sub

    Private Sub Create()
        Dim response = Mode.Connector.Services.CreateObject(SoveliaObjectRequest.Create(Item))
        If response.HttpCode = CInt(Net.HttpStatusCode.OK) Then
            ShowItem(response.Result.Result.Objects.FirstOrDefault())
            _createCommand.CanExecute = False
            Message = String.Format("Item {0} created.", Item.DocId)
        Else
            Message = response.ServerErrorMessage
        End If
    End Sub

End Class
