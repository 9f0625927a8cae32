Imports System.Windows
Imports System.Windows.Markup

''' <summary>
''' Represents markup extension that yields an instance of a <see cref="ActivateUserInterfaceCommand"/> type.
''' </summary>
Public Class ActivateUserInterfaceExtension
  Inherits CommandExtension

  Private _userInterfaceName As String

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="userInterfaceName">The name of a user interface to be activated.</param>
  Public Sub New(ByVal userInterfaceName As String)
    MyBase.New()
    ' This leaves CanExecute as Nothing and Indirect False.
    Me._userInterfaceName = userInterfaceName
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="userInterfaceName">The name of a user interface to be activated.</param>
  ''' <param name="canExecute">Name of a named range from the Excel file indicating whether command can be executed.</param>
  Public Sub New(ByVal userInterfaceName As String, ByVal canExecute As String)
    ' Passing False explicitly gives the same result as the default.
    MyBase.New(canExecute, False)
    Me._userInterfaceName = userInterfaceName
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="userInterfaceName">The name of a user interface to be activated.</param>
  ''' <param name="canExecute">Name of a named range from the Excel file indicating whether command can be executed.</param>
  ''' <param name="indirect">If <c>false</c> Excel formula reference (e.g. "R1C1" or "A1") to the cell. Otherwise, the name of name using native Excel mechanism.</param>
  Public Sub New(ByVal userInterfaceName As String, ByVal canExecute As String, ByVal indirect As Boolean)
    MyBase.New(canExecute, indirect)
    Me._userInterfaceName = userInterfaceName
  End Sub

  ''' <summary>
  ''' Gets or sets the name of user interface to be activated.
  ''' </summary>
  ''' <value>User interface name.</value>
  <ConstructorArgument("userInterfaceName")>
  Public Property UserInterfaceName As String
    Get
      Return _userInterfaceName
    End Get
    Set(ByVal value As String)
      _userInterfaceName = value
    End Set
  End Property

  ''' <summary>
  ''' Returns an object that is set as the value of the target property for this markup extension.
  ''' </summary>
  ''' <param name="serviceProvider">Object that can provide services for the markup extension.</param>
  ''' <returns>The value to be set on the property where the extension is applied.</returns>
  Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
    ' A missing IProvideValueTarget service returns Nothing instead of throwing.
    Dim provideValueTarget As IProvideValueTarget = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
    If provideValueTarget Is Nothing Then Return Nothing
    ' Non-FrameworkElement targets, such as a Setter in a style, receive Nothing.
    Dim frameworkElement As FrameworkElement = TryCast(provideValueTarget.TargetObject, FrameworkElement)
    If frameworkElement Is Nothing Then Return Nothing
    ' A new command is created for each element that uses the extension. It takes the interface
    ' name and the CanExecute cell name as they are at this call.
    Return New ActivateUserInterfaceCommand(frameworkElement, _userInterfaceName, CanExecute, Indirect)
  End Function
End Class
