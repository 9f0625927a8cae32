Imports System.Windows
Imports System.Windows.Markup

''' <summary>
''' Represents markup extension that yields an instance of a <see cref="ActivateProjectCommand"/> type.
''' </summary>
Public Class ActivateProjectExtension
  Inherits CommandExtension

  Private _projectName As String

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="projectName">The name of a project to be activated.</param>
  Public Sub New(projectName As String)
    MyBase.New()
    ' This leaves CanExecute as Nothing and Indirect False.
    Me._projectName = projectName
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="projectName">The name of a project to be activated.</param>
  ''' <param name="canExecute">Name of a named range from the Excel file indicating whether command can be executed.</param>
  Public Sub New(projectName As String, canExecute As String)
    ' Passing False explicitly matches the default, so the cell name is read as a formula
    ' reference.
    MyBase.New(canExecute, False)
    Me._projectName = projectName
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="projectName">The name of a project to be activated.</param>
  ''' <param name="canExecute">Name of a named range from the Excel file indicating whether command can be executed.</param>
  ''' <param name="indirect">If <c>false</c> Excel formula reference (e.g. "R1C1" or "A1") to the cell. Otherwise, the name of name using native Excel mechanism.</param>
  Public Sub New(projectName As String, canExecute As String, indirect As Boolean)
    MyBase.New(canExecute, indirect)
    Me._projectName = projectName
  End Sub

  ''' <summary>
  ''' Gets or sets the name of project to be activated.
  ''' </summary>
  ''' <value>Project name.</value>
  <ConstructorArgument("projectName")>
  Public Property ProjectName() As String
    Get
      Return _projectName
    End Get

    Set(ByVal value As String)
      _projectName = value
    End Set
  End Property

  ''' <summary>
  ''' Returns an object that is set as the value of the target property for this markup extension.
  ''' </summary>
  ''' <param name="serviceProvider">Object that can provide services for the markup extension.</param>
  ''' <returns>The value to be set on the property where the extension is applied.</returns>
  Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
    ' A missing IProvideValueTarget service returns Nothing instead of throwing.
    Dim provideValueTarget As IProvideValueTarget = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
    If provideValueTarget Is Nothing Then Return Nothing
    ' Non-FrameworkElement targets, such as a Setter in a style, receive Nothing.
    Dim frameworkElement As FrameworkElement = TryCast(provideValueTarget.TargetObject, FrameworkElement)
    If frameworkElement Is Nothing Then Return Nothing
    ' Each evaluation creates a new command for this element. The project name and CanExecute
    ' cell name are taken as they are at this call.
    Return New ActivateProjectCommand(frameworkElement, _projectName, CanExecute, Indirect)
  End Function
End Class
