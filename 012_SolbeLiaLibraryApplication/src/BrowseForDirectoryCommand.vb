' Lets a WPF application use the Windows Forms folder picker. Executing the command raises
' Executing and opens the dialog at the current SelectedDirectoryName. It stores the chosen path
' only when the user confirms with OK, and then raises Executed with the dialog result. GetOwner
' supplies a WPF window, and WindowWrapper turns it into the IWin32Window that the Forms dialog
' accepts as its owner. The event-argument classes only carry the DialogResult to handlers.
Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace SolbeLia.Library.Application
''' <summary>
''' Displays a Window to let user select a folder.
''' </summary>
Public Class BrowseForDirectoryCommand
    Inherits CommandPresenterBase

#Region "Constructors"

    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, localizationPath As String)
        MyBase.New(serviceContainer, localizationPath)
        ' Nothing has to be checked before a folder can be picked, so the command is enabled from
        ' creation.
        CanExecute = True
    End Sub

#End Region
#Region "Properties"

    Private _GetOwner As System.Func(Of Windows.Window)

    ''' <summary>
    ''' Specifies function used to resolve the owner of the folder browser dialog window in Wpf applications.
    ''' </summary>
    ''' <remarks>
    ''' If set to Nothing then the dialog is shown without an explicit owner.
    ''' </remarks>
    Public Property GetOwner() As System.Func(Of Windows.Window)
        Get
            Return _GetOwner
        End Get
        Set(v As System.Func(Of Windows.Window))
            _GetOwner = v
        End Set
    End Property

    Private _selectedDirectoryName As String

    Public Property SelectedDirectoryName() As String
        Get
            Return _selectedDirectoryName
        End Get
        Set(ByVal value As String)
            ' The shared String.Equals accepts Nothing on either side, so reassigning the same
            ' path, or Nothing over Nothing, raises no PropertyChanged.
            If Not String.Equals(_selectedDirectoryName, value) Then

                _selectedDirectoryName = value

                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedDirectoryName)))

            End If
        End Set
    End Property

#End Region
#Region "Methods"

    Protected Overrides Sub DoExecute(parameter As Object)

        OnExecuting(EventArgs.Empty)

        Dim result As DialogResult
        Using folderDialog As New FolderBrowserDialog
            folderDialog.SelectedPath = Me._selectedDirectoryName

            ' The ?. operator skips the call when no owner function is set. The owner is then
            ' Nothing, so control falls to the ownerless ShowDialog, and the same happens when the
            ' function itself returns Nothing.
            Dim owner = Me.GetOwner?.Invoke()
            Dim win32Owner As IWin32Window = If(owner Is Nothing, Nothing, New WindowWrapper(owner))

            If win32Owner IsNot Nothing Then
                result = folderDialog.ShowDialog(win32Owner)
            Else
                result = folderDialog.ShowDialog()
            End If

            ' On Cancel the previous path and its notifications stay untouched, but Executed still
            ' fires below with the Cancel result, so handlers must check Result.
            If result = DialogResult.OK Then
                SelectedDirectoryName = folderDialog.SelectedPath
            End If
        End Using

        OnExecuted(New BrowseForDirectoryCommandExecutedEventArgs(result))

    End Sub


#End Region

End Class
Public Class WindowWrapper
    Implements IWin32Window

    Private _handle As IntPtr
    Public Sub New(w As Windows.Window)
        ' The handle is read once, at construction, and is not refreshed if the window's handle
        ' changes later.
        _handle = (New Interop.WindowInteropHelper(w)).Handle
    End Sub

    Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
        Get
            Return _handle
        End Get
    End Property
End Class

Public Class DialogResultEventArgs
    Inherits EventArgs

    Private ReadOnly _result As DialogResult
    Public Sub New(result As DialogResult)
        _result = result
    End Sub
    Public ReadOnly Property Result As DialogResult
        Get
            Return _result
        End Get
    End Property

End Class
Public Class BrowseForDirectoryCommandExecutedEventArgs
    Inherits DialogResultEventArgs

    Public Sub New(result As DialogResult)
        MyBase.New(result)
    End Sub
End Class
End Namespace
