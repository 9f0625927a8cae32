Imports System.Windows
Imports System.Windows.Markup

''' <summary>
''' Represents markup extension that yields an instance of a <see cref="ExecuteCommand"/> type.
''' </summary>
Public Class ExecuteExtension
  Inherits CommandExtension

  Private _command As String
  Private _arguments As String

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="command">The name of a command located in AutomateWorks.
  ''' in the ribbon available in the AutomateWorks Mode.</param>
  Public Sub New(ByVal command As String)
    MyBase.New()
    ' This leaves Arguments and CanExecute as Nothing and Indirect False.
    Me._command = command
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="command">The name of a command located in AutomateWorks.</param>
  ''' <param name="arguments">Arguments passed to the command.</param>
  ''' <param name="canExecute">Name of a named range from the Excel file indicating whether command can be executed.</param>
  Public Sub New(ByVal command As String, ByVal arguments As String, ByVal canExecute As String)
    ' Indirect stays False here; only the four-argument form can set it.
    MyBase.New(canExecute)
    Me._command = command
    Me._arguments = arguments
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="command">The name of a command located in AutomateWorks.</param>
  ''' <param name="arguments">Arguments passed to the command.</param>
  ''' <param name="canExecute">Name of a named range from the Excel file indicating whether command can be executed.</param>
  ''' <param name="indirect">If <c>false</c> Excel formula reference (e.g. "R1C1" or "A1") to the cell. Otherwise, the name of name using native Excel mechanism.</param>
  Public Sub New(ByVal command As String, ByVal arguments As String, ByVal canExecute As String, ByVal indirect As Boolean)
    MyBase.New(canExecute, indirect)
    Me._command = command
    Me._arguments = arguments
  End Sub

  ''' <summary>
  ''' Gets or sets the name of a command located in AutomateWorks.
  ''' </summary>
  ''' <value>Name of the command.</value>
  <ConstructorArgument("command")>
  Public Property Command As String
    Get
      Return _command
    End Get
    Set(ByVal value As String)
      _command = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets arguments passed to the command.
  ''' </summary>
  ''' <value>Command's arguments.</value>
  Public Property Arguments As String
    Get
      Return _arguments
    End Get
    Set(ByVal value As String)
      _arguments = value
    End Set
  End Property

  ''' <summary>
  ''' Returns an object that is set as the value of the target property for this markup extension.
  ''' </summary>
  ''' <param name="serviceProvider">Object that can provide services for the markup extension.</param>
  ''' <returns>The value to be set on the property where the extension is applied.</returns>
  Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
    ' DirectCast of a Nothing service result yields Nothing, not an exception, so a missing
    ' service returns Nothing.
    Dim provideValueTarget As IProvideValueTarget = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
    If provideValueTarget Is Nothing Then Return Nothing
    ' Only a FrameworkElement target gets a command. For example, inside a Style Setter the
    ' target object is the Setter, so the property receives Nothing.
    Dim frameworkElement As FrameworkElement = TryCast(provideValueTarget.TargetObject, FrameworkElement)
    If frameworkElement Is Nothing Then Return Nothing
    ' Every evaluation creates a new command tied to this element. The property getters are
    ' used, so values set after construction are included.
    Return New ExecuteCommand(frameworkElement, Command, Arguments, CanExecute, Indirect)
  End Function
End Class
