' Holds everything a PromptDialog needs: texts, button captions and widths, font sizes, window
' sizing and the list of settings to edit, each with a default. The dialog copies the sizing,
' startup location and window style onto the window directly. It writes DialogResult back when Ok
' or Cancel is pressed. Only Settings raises PropertyChanged, so replacing the list updates
' bindings, while later changes to the other properties are not announced.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports SolbeLia.ObveVik.Activities

Public Class PromptParameters
    Implements INotifyPropertyChanged
    Implements Api.IPromptParameters
    'Other properties
    Public Property Title As String Implements Api.IPromptParameters.Title

    Public Property Message As String Implements Api.IPromptParameters.Message

    Public Property Details As String Implements Api.IPromptParameters.Details

    Public Property TopMost As Boolean Implements Api.IPromptParameters.TopMost

    ''' <summary>
    ''' Zero, the default, leaves the window's own size in place, because the dialog applies only
    ''' values above zero; the same holds for the height properties.
    ''' </summary>
    Public Property Width As Integer
    Public Property MinWidth As Integer
    Public Property MaxWidth As Integer

    Public Property Height As Integer
    Public Property MinHeight As Integer
    Public Property MaxHeight As Integer

    Public Property SizeToContent As SizeToContent = SizeToContent.WidthAndHeight
    Public Property WindowStartupLocation As WindowStartupLocation = WindowStartupLocation.CenterScreen
    Public Property ResizeMode As ResizeMode = ResizeMode.CanResize

    Public Property MessageFontSize As Integer = 16
    Public Property MessageTextWrapping As TextWrapping = TextWrapping.WrapWithOverflow
    Public Property DetailsFontSize As Integer = 13
    Public Property DetailsTextWrapping As TextWrapping = TextWrapping.WrapWithOverflow

    Public Property OkButtonText As String = "Ok"
    Public Property CancelButtonText As String = "Cancel"
    Public Property OkButtonWidth As Integer = 100
    Public Property CancelButtonWidth As Integer = 100
    Public Property CancelButtonVisibility As Visibility = Visibility.Visible
    Public Property ButtonsHorizontalAlignment As HorizontalAlignment = HorizontalAlignment.Right

    ''' <summary>
    ''' Stays False until Ok sets it to True; Cancel sets it back to False.
    ''' </summary>
    Public Property DialogResult As Boolean = False
    Public Property WindowStyle As WindowStyle = WindowStyle.SingleBorderWindow

    ''' <summary>
    ''' Starts as an empty list, so the dialog hides its settings area unless items are added or
    ''' another list is assigned.
    ''' </summary>
    Private _settings As New List(Of SettingBase)
    Public Property Settings As List(Of SettingBase)
        Get
            Return _settings
        End Get
        Set(value As List(Of SettingBase))
            _settings = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' CallerMemberName fills in the caller's name, so the Settings setter raises "Settings".
    ''' </summary>
    Private Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
