' User control that hosts a workbook presenter and serves as the anchor for ranges and commands.
' When loaded outside the designer, it gets an IWorkbookPresenter from the nearest ancestor
' presenter through PresenterHelper. It resolves its FileName against the parent's assembly
' folder, hands an existing file to the presenter or reports a translated error, and then becomes
' the presenter's view through DataContext. The Create methods return ranges and commands tied to
' this control, and Save writes the presenter's workbook, reporting failures through the message
' service.
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Application


Public Class Workbook
  Inherits UserControl

  Public Shared ReadOnly FileNameProperty As DependencyProperty

  ''' <summary>
  ''' Registers FileName with a default of Nothing.
  ''' </summary>
  Shared Sub New()
    ' Property Registrations
    FileNameProperty = DependencyProperty.Register("FileName", GetType(String), GetType(Workbook), New FrameworkPropertyMetadata(Nothing))
  End Sub

  Public Sub New()
    MyBase.New()

    ' Binds FileName to "FileName" on the DataContext; a FileName set locally in XAML replaces
    ' this binding. Before loading, the binding reads the inherited DataContext; once
    ' UpdateDataContext sets the presenter as DataContext, it reads the presenter's FileName.
    Dim numberFormatBindingInfo As New Binding("FileName")
    Me.SetBinding(Workbook.FileNameProperty, numberFormatBindingInfo)
  End Sub

  <Category("AutomateWorks")>
  Public Property FileName As String
    Get
      Return CStr(Me.GetValue(Workbook.FileNameProperty))
    End Get
    Set(ByVal value As String)
      Me.SetValue(Workbook.FileNameProperty, value)
    End Set
  End Property

  Private ReadOnly Property Presenter As IWorkbookPresenter
    Get
      Return Me._presenter
    End Get
  End Property

  Private _presenter As IWorkbookPresenter

  Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    ' Bind the Presenter to the DataContext only if the form is not in design mode.
    If Not DesignerProperties.GetIsInDesignMode(Me) Then
      Me.UpdateDataContext()
    End If
  End Sub

  ''' <summary>
  ''' Drops the presenter reference and forces a garbage collection only when a presenter was set;
  ''' the next Loaded event fetches a new presenter.
  ''' </summary>
  Private Sub Workbook_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
    If Me._presenter IsNot Nothing Then
      Me._presenter = Nothing
      GC.Collect()
    End If
  End Sub

  Private Sub UpdateDataContext()
    ' A Nothing result, as in the cases listed for PresenterHelper.GetPresenter, leaves the
    ' inherited DataContext in place.
    Me._presenter = CType(PresenterHelper.GetPresenter(Me, GetType(IWorkbookPresenter)), IWorkbookPresenter)

    If Me._presenter Is Nothing Then
      Return
    End If

    ' FileName is read here, before DataContext changes, so a bound value still comes from the
    ' inherited DataContext.
    Dim fileName As String = Me.FileName

    ' With no file name, the method returns before DataContext is set: the presenter is kept but
    ' not bound to this control.
    If String.IsNullOrEmpty(fileName) Then
      Return
    End If

    ' A relative name is joined to the folder of the parent's assembly, not this control's:
    ' "Book.xlsx" with the parent's assembly in "C:\App" becomes "C:\App\Book.xlsx". Rooted names
    ' and unparented controls use the name unchanged.
    If Not Path.IsPathRooted(fileName) AndAlso Me.Parent IsNot Nothing Then
      Dim dir As String = Path.GetDirectoryName(Me.Parent.GetType.Assembly.Location)

      ' Adds the trailing separator so the plain concatenation below does not merge the folder and
      ' file names.
      If Not dir.EndsWith(Path.DirectorySeparatorChar) Then
        dir += Path.DirectorySeparatorChar
      End If

      fileName = dir & fileName
    End If

    Dim messageService As IMessageService = Me._presenter.ServiceContainer.GetService(Of IMessageService)()
    Dim translationProvider As ITranslationProvider = Me._presenter.ServiceContainer.GetService(Of ITranslationProvider)()
    Dim focus As Focusable = New Focusable(Me)

    ' A missing file still ends with the presenter as DataContext, but the presenter's FileName
    ' stays unset.
    If File.Exists(fileName) Then
      Me._presenter.FileName = fileName
    Else
      Dim message As String = translationProvider.Translate("Modes.AutomateMode.Messages.WorkbookNotFound")

      ' The resolved path fills the placeholder in the translated text, and the control is passed
      ' wrapped in Focusable so the message refers back to it.
      messageService.ReportMessage(Severity.Error, String.Format(message, fileName), Me.GetType().Name, focus)
    End If

    Me.DataContext = Me._presenter
  End Sub

  ''' <summary>
  ''' Does nothing when there is no presenter or it has no workbook; otherwise save failures are
  ''' reported rather than thrown.
  ''' </summary>
  Public Sub Save()
    If Me._presenter Is Nothing OrElse Me._presenter.Workbook Is Nothing Then
      Return
    End If

    Try
      Me._presenter.Workbook.Save()
    Catch ex As Exception
      Dim messageService As IMessageService = Me._presenter.ServiceContainer.GetService(Of IMessageService)()

      If messageService Is Nothing Then
        ' With no message service registered, the original exception is rethrown with its stack
        ' intact.
        Throw
      Else
        Dim focus As Focusable = New Focusable(Me)

        messageService.ReportMessage(Severity.Error, $"Failed to save workbook: '{ex.Message}'", Me.GetType().Name, focus)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Each Create overload builds a range over the named range for this control, using False for
  ''' indirect unless it is given; the Boolean defaults map True and False.
  ''' </summary>
  Public Function CreateBooleanRange(ByVal rangeName As String) As BooleanRange
    Return New BooleanRange(Me, rangeName, True, False, False)
  End Function

  Public Function CreateBooleanRange(ByVal rangeName As String, ByVal trueValue As Object, ByVal falseValue As Object) As BooleanRange
    Return New BooleanRange(Me, rangeName, trueValue, falseValue, False)
  End Function

  Public Function CreateBooleanRange(ByVal rangeName As String, ByVal trueValue As Object, ByVal falseValue As Object, ByVal indirect As Boolean) As BooleanRange
    Return New BooleanRange(Me, rangeName, trueValue, falseValue, indirect)
  End Function

  Public Function CreateDoubleRange(ByVal rangeName As String) As DoubleRange
    Return New DoubleRange(Me, rangeName, Nothing, Nothing, False)
  End Function

  Public Function CreateDoubleRange(ByVal rangeName As String, ByVal minValue As Double?, ByVal maxValue As Double?) As DoubleRange
    Return New DoubleRange(Me, rangeName, minValue, maxValue, False)
  End Function

  Public Function CreateDoubleRange(ByVal rangeName As String, ByVal minValue As Double?, ByVal maxValue As Double?, ByVal indirect As Boolean) As DoubleRange
    Return New DoubleRange(Me, rangeName, minValue, maxValue, indirect)
  End Function

  ''' <summary>
  ''' The last argument stays False here, whereas SelectedIndexExtension passes True.
  ''' </summary>
  Public Function CreateIntegerRange(ByVal rangeName As String) As IntegerRange
    Return New IntegerRange(Me, rangeName, Nothing, Nothing, False, False)
  End Function

  Public Function CreateIntegerRange(ByVal rangeName As String, ByVal minValue As Integer?, ByVal maxValue As Integer?) As IntegerRange
    Return New IntegerRange(Me, rangeName, minValue, maxValue, False, False)
  End Function

  Public Function CreateIntegerRange(ByVal rangeName As String, ByVal minValue As Integer?, ByVal maxValue As Integer?, ByVal indirect As Boolean) As IntegerRange
    Return New IntegerRange(Me, rangeName, minValue, maxValue, indirect, False)
  End Function

  Public Function CreateStringRange(ByVal rangeName As String) As StringRange
    Return New StringRange(Me, rangeName, False)
  End Function

  Public Function CreateStringRange(ByVal rangeName As String, ByVal indirect As Boolean) As StringRange
    Return New StringRange(Me, rangeName, indirect)
  End Function

  Public Function CreateListRange(ByVal rangeName As String) As ListRange
    Return New ListRange(Me, rangeName, False, False)
  End Function

  Public Function CreateListRange(ByVal rangeName As String, ByVal indirect As Boolean) As ListRange
    Return New ListRange(Me, rangeName, indirect, False)
  End Function

  Public Function CreateListRange(ByVal rangeName As String, ByVal indirect As Boolean, ByVal transpose As Boolean) As ListRange
    Return New ListRange(Me, rangeName, indirect, transpose)
  End Function

  Public Function CreateVisibilityRange(ByVal rangeName As String) As VisibilityRange
    ' Defaults to the enum member names, as VisibilityExtension does.
    Return New VisibilityRange(Me, rangeName, Visibility.Visible.ToString(), Visibility.Collapsed.ToString(), Visibility.Hidden.ToString(), False)
  End Function

  Public Function CreateVisibilityRange(ByVal rangeName As String, ByVal visibleValue As Object, ByVal collapsedValue As Object, ByVal hiddenValue As Object) As VisibilityRange
    Return New VisibilityRange(Me, rangeName, visibleValue, collapsedValue, hiddenValue, False)
  End Function

  Public Function CreateVisibilityRange(ByVal rangeName As String, ByVal visibleValue As Object, ByVal collapsedValue As Object, ByVal hiddenValue As Object, ByVal indirect As Boolean) As VisibilityRange
    Return New VisibilityRange(Me, rangeName, visibleValue, collapsedValue, hiddenValue, indirect)
  End Function

  ''' <summary>
  ''' Command factories tie each command to this control; the remaining arguments are fixed at
  ''' Nothing and False.
  ''' </summary>
  Public Function CreateActivateProjectCommand(ByVal projectName As String) As System.Windows.Input.ICommand
    Return New ActivateProjectCommand(Me, projectName, Nothing, False)
  End Function

  Public Function CreateActivateUserInterfaceCommand(ByVal userInterfaceName As String) As System.Windows.Input.ICommand
    Return New ActivateUserInterfaceCommand(Me, userInterfaceName, Nothing, False)
  End Function

  Public Function CreateExecuteCommand(ByVal command As String, ByVal arguments As String) As System.Windows.Input.ICommand
    Return New ExecuteCommand(Me, command, arguments, Nothing, False)
  End Function

  Public Function CreateRunConfiguratorCommand() As System.Windows.Input.ICommand
    Return New RunConfiguratorCommand(Me, Nothing)
  End Function

End Class
