' Adapts a WPF Window to IUserInterface as a centred, content-sized, non-resizable dialog. Show
' raises Activated and then opens the window modal or modeless, remembering a modal show so that
' Close(result) may set DialogResult. When the window closes, the Closed handler raises Terminated
' and then Deactivated. Changes to the window's size, position and visibility are re-raised as
' PropertyChanged on the dispatcher thread. Header is the window Title, rebuilt from
' ApplicationName and DocumentName whenever either is set.
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Interfaces.Application

Public Delegate Sub UserInterfaceEventHandler(sender As Object, e As UserInterfaceEventArgs)

''' <summary> A dialog user interface. </summary>
''' <remarks> 12/15/2022. </remarks>
Public Class DialogUserInterface
	Inherits Window
	Implements IUserInterface

	Public Sub New()
		WindowStartupLocation = WindowStartupLocation.CenterScreen
		SizeToContent = SizeToContent.WidthAndHeight
		ResizeMode = ResizeMode.NoResize
		Topmost = False
	End Sub

	''' <summary>
	''' Shadows Window.Activate so the interface member maps onto the base call.
	''' </summary>
	Public Shadows Sub Activate() Implements IUserInterface.Activate
		MyBase.Activate()
	End Sub

	Public Overridable Sub Initialize() Implements IUserInterface.Initialize
		' Shows the dialog and its view modeless, as Show() does.
		IUserInterface_Show(False)
	End Sub

	Public Overridable Sub Terminate() Implements IUserInterface.Terminate
		Close()
	End Sub

	Private Sub IUserInterface_Close() Implements IUserInterface.Close
		Close()
	End Sub

	''' <summary>
	''' In WPF, DialogResult can only be set on a window shown with ShowDialog, so a modeless
	''' dialog is closed without it.
	''' </summary>
	Private Sub IUserInterface_Close(result As Boolean) Implements IUserInterface.Close
		If _shownModal Then DialogResult = result
		Close()
	End Sub

	''' <summary>
	''' Set to True only by a modal Show and never cleared here; Close(result) reads it.
	''' </summary>
	Private _shownModal As Boolean

	''' <summary>
	''' Only these five dependency properties are forwarded, so a Title change made through Header
	''' raises no PropertyChanged.
	''' </summary>
	Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
		MyBase.OnPropertyChanged(e)

		Select Case e.Property.Name
			Case "Width", "Height", "Top", "Left", "Visibility"
				INotifyPropertyChanged_OnPropertyChanged(New PropertyChangedEventArgs(e.Property.Name))

		End Select

	End Sub

	''' <summary>
	''' Setting either name rebuilds the Title; for example, with ApplicationName "App" and
	''' DocumentName still Nothing, the Title becomes "App - ", because interpolation turns Nothing
	''' into an empty string.
	''' </summary>
	Public Property ApplicationName As String Implements IUserInterface.ApplicationName
		Get
			Return _applicationName
		End Get
		Set(value As String)
			_applicationName = value

			' Update header
			Header = $"{_applicationName} - {_documentName}"
		End Set
	End Property
	Private _applicationName As String


	Public Property DocumentName As String Implements IUserInterface.DocumentName
		Get
			Return _documentName
		End Get
		Set(value As String)
			_documentName = value

			' Update header
			Header = $"{_applicationName} - {_documentName}"
		End Set
	End Property
	Private _documentName As String


	''' <summary>
	''' Always True, so this dialog never vetoes a close request.
	''' </summary>
	Public ReadOnly Property CanBeClosed As Boolean Implements IUserInterface.CanBeClosed
		Get
			Return True
		End Get
	End Property

	Public Property Header As String Implements IUserInterface.Header
		Get
			Return Me.Title
		End Get
		Set(value As String)
			Me.Title = value
		End Set
	End Property

	Public Property IconResourceKey As String Implements IUserInterface.IconResourceKey
		Get
			Return _iconResourceKey
		End Get
		Set(value As String)
			_iconResourceKey = value
		End Set
	End Property
	Private _iconResourceKey As String

	''' <summary>
	''' The getter returns Nothing when ToolTip holds non-string content.
	''' </summary>
	Private Property IUserInterface_ToolTip As String Implements IUserInterface.ToolTip
		Get
			Return TryCast(Me.ToolTip, String)
		End Get
		Set(value As String)
			Me.ToolTip = value

		End Set
	End Property

	''' <summary>
	''' The getter returns Nothing if Content is not an IView; the setter stores Nothing for an
	''' IView that is not a UIElement.
	''' </summary>
	Public Property View As IView Implements IUserInterface.View
		Get
			Return TryCast(Me.Content, IView)
		End Get
		Set(value As IView)
			Content = TryCast(value, UIElement)
		End Set
	End Property

	''' <summary>
	''' Hiding sets Collapsed, not Hidden; both Hidden and Collapsed read back as False.
	''' </summary>
	Public Property Visible As Boolean Implements IUserInterface.Visible
		Get
			If Me.Visibility = Visibility.Visible Then
				Return True
			Else
				Return False
			End If
		End Get
		Set(value As Boolean)
			If value = True Then
				Me.Visibility = Visibility.Visible
			Else
				Me.Visibility = Visibility.Collapsed
			End If
		End Set
	End Property

	''' <summary>
	''' Writes through this shadowing property reach the dependency property, so OnPropertyChanged
	''' forwards them as PropertyChanged.
	''' </summary>
	Public Shadows Property Height As Double Implements IUserInterface.Height
		Get
			Return MyBase.Height
		End Get
		Set(value As Double)
			MyBase.Height = value
		End Set
	End Property

	Public Shadows Property Left As Double Implements IUserInterface.Left
		Get
			Return MyBase.Left
		End Get
		Set(value As Double)
			MyBase.Left = value
		End Set
	End Property

	Public Shadows Property Top As Double Implements IUserInterface.Top
		Get
			Return MyBase.Top
		End Get
		Set(value As Double)
			MyBase.Top = value
		End Set
	End Property

	Private Property IUserInterface_Width As Double Implements IUserInterface.Width
		Get
			Return Me.Width
		End Get
		Set(value As Double)
			Me.Width = value
		End Set
	End Property

	''' <summary> Terminated. </summary>
	''' <remarks> 12/15/2022. </remarks>
	Public Event Terminated As EventHandler Implements IUserInterface.Terminated
	''' <summary>
	''' On a foreign thread the call is queued to the dispatcher, where it re-enters itself, passes
	''' the thread check and raises the event asynchronously.
	''' </summary>
	Protected Overridable Sub OnTerminated(e As EventArgs)
		If Me.Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
			RaiseEvent Terminated(Me, e)
		Else
			Me.Dispatcher.BeginInvoke(New Action(Of EventArgs)(AddressOf OnTerminated), e)
		End If
	End Sub

	''' <summary> Property changed. </summary>
	''' <remarks> 12/15/2022. </remarks>
	Public Event PropertyChanged As PropertyChangedEventHandler Implements IUserInterface.PropertyChanged
	''' <summary>
	''' Same marshalling as OnTerminated: callers on any thread get the event raised on the window's
	''' dispatcher thread, but not before this call returns.
	''' </summary>
	Protected Sub INotifyPropertyChanged_OnPropertyChanged(e As PropertyChangedEventArgs)
		If Me.Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
			RaiseEvent PropertyChanged(Me, e)
		Else
			Me.Dispatcher.BeginInvoke(New Action(Of PropertyChangedEventArgs)(AddressOf INotifyPropertyChanged_OnPropertyChanged), e)
		End If
	End Sub

	''' <summary>
	''' Runs for every close, whether from Terminate, either Close overload or the user, and raises
	''' Terminated before Deactivated.
	''' </summary>
	Private Sub DialogUserInterface_Closed(sender As Object, e As EventArgs) Handles Me.Closed
		OnTerminated(System.EventArgs.Empty)
		RaiseEvent IUserInterface_Deactivated(Me, System.EventArgs.Empty)

	End Sub

	''' <summary> Shows this object. </summary>
	''' <remarks> 12/15/2022. </remarks>
	''' <param name="modal"> True to modal. </param>
	''' <returns> A Boolean? </returns>
	Private Function IUserInterface_Show(modal As Boolean) As Boolean? Implements IUserInterface.Show
		' Activated fires before the window appears; for a modal show, ShowDialog blocks until the
		' window closes and returns its DialogResult, while a modeless show returns Nothing at
		' once.
		RaiseEvent IUserInterface_Activated(Me, System.EventArgs.Empty)
		If modal Then
			_shownModal = True
			Return MyBase.ShowDialog()
		Else
			MyBase.Show()
			Return Nothing
		End If
	End Function

	''' <summary> Shows this object. </summary>
	''' <remarks> 12/15/2022. </remarks>
	''' <returns> A Boolean? </returns>
	Private Function IUserInterface_Show() As Boolean? Implements IUserInterface.Show
		Return IUserInterface_Show(False)
	End Function

	Private Sub IUserInterface_Hide() Implements IUserInterface.Hide
		MyBase.Hide()
	End Sub

	Public Property State As WindowState Implements IUserInterface.State
		Get
			Return MyBase.WindowState
		End Get
		Set(value As WindowState)
			MyBase.WindowState = value
		End Set
	End Property

	Private Property IUserInterface_TopMost As Boolean Implements IUserInterface.TopMost
		Get
			Return MyBase.Topmost
		End Get
		Set(value As Boolean)
			MyBase.Topmost = value

		End Set
	End Property

	''' <summary> Activated. </summary>
	''' <remarks> 2/3/2023. </remarks>
	Private Event IUserInterface_Activated As EventHandler Implements SolbeLia.Interfaces.Application.IUserInterface.Activated

	''' <summary> Deactivated. </summary>
	''' <remarks> 2/3/2023. </remarks>
	Private Event IUserInterface_Deactivated As EventHandler Implements SolbeLia.Interfaces.Application.IUserInterface.Deactivated
End Class
