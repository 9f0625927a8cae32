' Hosts a Windows Forms document viewer inside a WPF control to preview the presenter's document,
' and shows a bitmap instead when no viewer can be created. Assigning a presenter creates the
' viewer and opens the document. The viewer's creation event opens it again on the UI dispatcher.
' Unloading detaches and disposes the viewer and loading rebuilds it, so the viewer exists only
' while the control is in the visual tree.
Imports System.Windows.Controls
Imports System.Windows.Forms.Integration
Imports SolbeLia.Forms.EDrawings
Imports System.Windows

<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ObveVik.DocumentPreviewPresenter))>
Partial Public Class DocumentPreviewView
    Inherits UserControl
    Implements SolbeLia.Interfaces.Application.IView

#Region "IView Interface Implementation"

#Region "Properties"

    Public Property Presenter As SolbeLia.Interfaces.Application.IPresenter Implements SolbeLia.Interfaces.Application.IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As SolbeLia.Interfaces.Application.IPresenter)
            Me.DataContext = value
            ' Assigning Nothing leaves any existing viewer in place and opens nothing.
            If value IsNot Nothing Then
                CreateEdrawingsViewer()
                LoadPreviewDocument()
            End If
        End Set
    End Property

#End Region

#End Region

    Sub New()
        InitializeComponent()
    End Sub

#Region "Create Eddrawings Viewer"

    Sub CreateEdrawingsViewer()


        ' This guard keeps one viewer per host, so repeat calls from the setter or from Loaded do
        ' nothing while a child exists.
        If WindowsFormsHost.Child Is Nothing Then
            Dim _presenter = CType(Me.DataContext, SolbeLia.ObveVik.DocumentPreviewPresenter)
            Dim eDrawingsHost As EDrawingsHost = EDrawingsViewFactory.CreateEdrawingsViewer
            ' With no viewer available, the static preview image is shown and the host stays
            ' empty, so later load attempts skip opening.
            If eDrawingsHost Is Nothing Then
                PreviewBitmap.Visibility = Visibility.Visible
                WindowsFormsHost.Visibility = Visibility.Collapsed
                Return
            End If
            PreviewBitmap.Visibility = Visibility.Collapsed
            WindowsFormsHost.Visibility = Visibility.Visible
            AddHandler eDrawingsHost.OnViewerCreated, Sub(seder, viewer)
                                                          ' BeginInvoke queues the load on the control's
                                                          ' dispatcher, so the document opens after the
                                                          ' creation callback returns.
                                                          Me.Dispatcher.BeginInvoke(Sub()
                                                                                        LoadPreviewDocument()
                                                                                    End Sub)
                                                      End Sub

            WindowsFormsHost.Child = eDrawingsHost
        End If
    End Sub

    Private Sub LoadPreviewDocument()


        Dim _presenter = CType(Me.Presenter, SolbeLia.ObveVik.DocumentPreviewPresenter)
        ' TryCast returns Nothing while the fallback image is in use, so no open is attempted.
        Dim eDrawingsHost As EDrawingsHost = TryCast(WindowsFormsHost.Child, EDrawingsHost)

        If eDrawingsHost IsNot Nothing Then

            Try
                eDrawingsHost.OpenDocument(_presenter.DocumentPath)

            Catch ex As Exception
                ' Open failures are only traced, and the view stays up with an empty viewer.
                Trace.TraceError("Error opening document in eDrawings Viewer: " & ex.Message)

            End Try
        End If
    End Sub

#End Region

    Private Sub DocumentPreviewView2_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A viewer disposed on unload is rebuilt here; its creation event loads the document.
        If Me.DataContext IsNot Nothing AndAlso WindowsFormsHost.Child Is Nothing Then
            CreateEdrawingsViewer()
        End If
    End Sub

    Private Sub DocumentPreviewView2_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded

        Trace.TraceInformation("DocumentPreviewView2 Unloaded")
        Dim eDrawingsHost As EDrawingsHost = TryCast(WindowsFormsHost.Child, EDrawingsHost)

        If eDrawingsHost IsNot Nothing Then
            ' The viewer is detached before disposal so the host never holds a disposed control,
            ' and the empty Child lets Loaded rebuild it.
            WindowsFormsHost.Child = Nothing

            eDrawingsHost.Dispose()
        End If
    End Sub

End Class
