Imports System.Windows.Markup

''' <summary>
''' Represents base implementation for markup extension that allows yielding command.
''' </summary>
Public MustInherit Class CommandExtension
  Inherits MarkupExtension

  ''' <summary>
  ''' CanExecute holds the name of the cell whose value gates the command. Indirect defaults to
  ''' False. Derived extensions build the command itself in ProvideValue.
  ''' </summary>
  Private _canExecute As String
  Private _indirect As Boolean

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  Protected Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="canExecute">Name of a named range from the Excel file indicating whether command can be executed.</param>
  Protected Sub New(ByVal canExecute As String)
    MyBase.New()
    ' This constructor leaves Indirect False, so the name is read as a formula reference such as
    ' "A1" or "R1C1".
    _canExecute = canExecute
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="canExecute">Name of a named range from the Excel file indicating whether command can be executed.</param>
  ''' <param name="indirect">If <c>false</c> Excel formula reference (e.g. "R1C1" or "A1") to the cell. Otherwise, the name of name using native Excel mechanism.</param>
  Protected Sub New(ByVal canExecute As String, ByVal indirect As Boolean)
    MyBase.New()
    _canExecute = canExecute
    ' Indirect True makes the name resolve through a name defined in the workbook, not through a
    ' cell reference.
    _indirect = indirect
  End Sub

  ''' <summary>
  ''' Gets or sets the name of named range from the Excel file.
  ''' </summary>
  ''' <value>Name of the named range from the Excel file.</value>
  <ConstructorArgument("canExecute")>
  Public Property CanExecute As String
    Get
      Return _canExecute
    End Get
    Set(ByVal value As String)
      _canExecute = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets a value indicating whether the specified reference is an Excel formula reference (e.g. "R1C1" or "A1") or the name of a name created using native Excel mechanism.
  ''' </summary>
  ''' <value><c>False</c> if the specified reference is an Excel formula reference (e.g. "R1C1" or "A1"), or <c>True</c> if the specified reference is the name of a name created using native Excel mechanism.</value>
  <ConstructorArgument("indirect")>
  Public Property Indirect As Boolean
    Get
      Return _indirect
    End Get
    Set(ByVal value As Boolean)
      _indirect = value
    End Set
  End Property
End Class
