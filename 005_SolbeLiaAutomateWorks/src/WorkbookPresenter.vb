' Wraps one workbook that is obtained through a data adapter service. Setting FileName releases
' the current workbook, asks the IDataAdapter service for the new one, and then keeps that
' workbook's own adapter. Run builds a command source over the current workbook and hands it to an
' engine created by the Application service. When built with a composite parent, the presenter
' adds itself to that parent's children. Dispose releases the workbook and shuts down the kept
' adapter.
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Application

Public Class WorkbookPresenter
    Inherits SolbeLia.Library.PresenterBase
    Implements SolbeLia.Interfaces.AutomateWorks.IWorkbookPresenter


    Private _workbook As IWorkbook
    Private _parent As IPresenter
    Private _fileName As String
    ''' <summary>
    ''' AddChild and RemoveChild edit this list, which is the one handed to the Children collection
    ''' below.
    ''' </summary>
    Private _actualChildren As List(Of IPresenter) = New List(Of IPresenter)()
    Private _children As CompositePresenterCollection = New CompositePresenterCollection(_actualChildren)
    Private _dataAdapter As Interfaces.AutomateWorks.IDataAdapter

    ''' <summary>
    ''' With this constructor Parent stays Nothing and the presenter is added to no parent.
    ''' </summary>
    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

    Public Sub New(parent As IPresenter)
        MyBase.New(parent.ServiceContainer)
        _parent = parent
        ' A parent that is not a composite presenter is still kept as Parent but does not get this
        ' presenter as a child.
        Dim mycomposite As ICompositePresenter = TryCast(parent, ICompositePresenter)
        If Not (mycomposite Is Nothing) Then
            mycomposite.AddChild(Me)
        End If
    End Sub

    Public ReadOnly Property Workbook As IWorkbook Implements IWorkbookPresenter.Workbook
        Get
            Return _workbook
        End Get
    End Property

    Public ReadOnly Property Parent As IPresenter Implements ICompositePresenter.Parent
        Get
            Return _parent
        End Get
    End Property

    Public Property FileName As String Implements IWorkbookPresenter.FileName
        Get
            Return _fileName
        End Get
        Set
            ' String.Equals treats two Nothing values as equal, so assigning the current name
            ' again, even Nothing, does not reload the workbook.
            If (String.Equals(_fileName, Value)) Then
                Return
            End If
            _fileName = Value
            UpdateWorkbook()
        End Set
    End Property

    Public ReadOnly Property Children As CompositePresenterCollection Implements ICompositePresenter.Children
        Get
            Return _children
        End Get
    End Property

    Public ReadOnly Property DataAdapter As Interfaces.AutomateWorks.IDataAdapter Implements IWorkbookPresenter.DataAdapter
        Get
            Return _dataAdapter
        End Get
    End Property

    Private Sub UpdateWorkbook()
        Try
            ' The previous workbook is closed only if it was opened, but it is always disposed,
            ' and its adapter reference is dropped with it.
            If _workbook IsNot Nothing Then
                If _workbook.WasOpened Then
                    _workbook.Close()
                End If

                _workbook.Dispose()
                _workbook = Nothing
                _dataAdapter = Nothing
            End If

            Dim dataAdapter As Interfaces.AutomateWorks.IDataAdapter = ServiceContainer.GetService(Of Interfaces.AutomateWorks.IDataAdapter)()
            ' The service adapter is used only to obtain the workbook; the adapter kept afterwards
            ' comes from the workbook itself.
            _workbook = dataAdapter.GetWorkbook(_fileName)

            ' When no workbook is returned, _dataAdapter stays Nothing.
            If _workbook IsNot Nothing Then
                _dataAdapter = _workbook.DataAdapter
            End If
        Catch ex As Exception
            Dim messageService As IMessageService = ServiceContainer.GetService(Of IMessageService)()

            If messageService IsNot Nothing Then
                messageService.ReportMessage(ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the command sheet of the given name in this workbook; the run goes on in the
    ''' background and writes each step's state to its row.
    ''' </summary>
    Public Sub Run(commandListName As String) Implements IWorkbookPresenter.Run
        Dim application = ServiceContainer.GetService(Of Application)()
        Dim settings = TryCast(application.Settings, RegistrySettings)
        ' The status column is written unless the settings are RegistrySettings with
        ' UpdateExcelStatusColumn off; with any other settings type it is always written.
        Dim source As New ExcelCommandSource(_workbook, commandListName, Nothing, settings Is Nothing OrElse settings.UpdateExcelStatusColumn)
        ' CancellationToken.None means this run cannot be cancelled from here.
        application.CreateEngine(source).RunTasks(Threading.CancellationToken.None)
    End Sub

    Public Sub AddChild(child As IPresenter) Implements ICompositePresenter.AddChild
        _actualChildren.Add(child)
    End Sub

    Public Sub RemoveChild(child As IPresenter) Implements ICompositePresenter.RemoveChild
        ' Removing a child that was never added does nothing.
        If Not _actualChildren.Contains(child) Then Return
        _actualChildren.Remove(child)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        If _workbook IsNot Nothing Then
            _workbook.Dispose()
        End If
        _workbook = Nothing

        If _dataAdapter IsNot Nothing Then
            ' The adapter is shut down before it is disposed. Both fields are then cleared, so a
            ' second Dispose call skips this cleanup.
            _dataAdapter.ShutDown()
            _dataAdapter.Dispose()
        End If
        _dataAdapter = Nothing
    End Sub
End Class
