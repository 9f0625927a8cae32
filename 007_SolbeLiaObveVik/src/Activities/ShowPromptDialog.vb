' Defines workflow activities that build and show a prompt dialog. Option activities such as
' AddDirectoryOption, AddFileOption and AddLabelOption each turn their arguments into one
' IPromptOption item through GetItem, and UsingPromptOptions and UsingListOptionItems collect such
' items. ShowPromptDialog reads its arguments into one PromptParameters object and keeps the
' options that are SettingBase instances. It passes that object to the ShowPromptDialog method of
' the object returned by GetObveVik, then schedules the OK or Cancel handler according to
' DialogResult. UsingPromptOption is a base for activities that act on one existing option, and it
' shares the cancellation and enabled checks that ShowPromptDialog uses.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Controls
Imports Microsoft.VisualBasic.Activities
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Markup

Namespace SolbeLia.ObveVik.Activities

  '''<summary>
  '''Prompt option which accepts directory path.
  '''</summary>
  <ActivityGroup("User Interaction")>
  Public Class AddDirectoryOption
    Inherits AddPromptOption(Of IDirectoryOption)

    ''' <summary>
    ''' The directory is read through the activity context on each execution, so every run can
    ''' supply a different path.
    ''' </summary>
    <RequiredArgument()>
    <Category("Input")>
    <Description("Initial value of the directory option.")>
    Public Property Value As InArgument(Of IO.DirectoryInfo) = New VisualBasicValue(Of IO.DirectoryInfo)($"")

    ''' <summary>
    ''' Builds a new DirectorySetting on every call, so options created by separate runs never share
    ''' one instance.
    ''' </summary>
    Protected Overrides Function GetItem(c As NativeActivityContext) As IPromptOption
      Return New DirectorySetting() With {
        .Value = Value.Get(c)
      }
    End Function

  End Class

  '''<summary>
  '''Prompt option which accepts file path.
  '''</summary>
  <ActivityGroup("User Interaction")>
  Public Class AddFileOption
    Inherits AddPromptOption(Of IFileOption)

    <RequiredArgument()>
    <Category("Input")>
    <Description("Initial value of the file option.")>
    Public Property Value As InArgument(Of IO.FileInfo) = New VisualBasicValue(Of IO.FileInfo)($"")

    ''' <summary>
    ''' Follows the directory option: the file argument is evaluated in the running context and
    ''' assigned to a new FileSetting.
    ''' </summary>
    Protected Overrides Function GetItem(c As NativeActivityContext) As IPromptOption
      Return New FileSetting() With {
        .Value = Value.Get(c)
      }
    End Function
  End Class

  ''' <summary>
  ''' A label option carries only text: GetItem reads the Prompt argument, which is declared on the
  ''' base class, and sets no Value.
  ''' </summary>
  <ActivityGroup("User Interaction")>
  Public Class AddLabelOption
    Inherits AddPromptOption(Of ILabelOption)

    Protected Overrides Function GetItem(c As NativeActivityContext) As IPromptOption
      Return New LabelSetting() With {
        .Prompt = Prompt.Get(c)
      }
    End Function
  End Class

  '''<summary>
  '''Container for items which should be added to a list option item.
  '''</summary>
  <ActivityGroup("User Interaction")>
  Public Class UsingListOptionItems
    Inherits UsingList(Of ListOptionItem)

  End Class

  ''' <summary>
  ''' Holds items of type IPromptOption, which is the same element type that
  ''' ShowPromptDialog.Options takes.
  ''' </summary>
  <ActivityGroup("User Interaction")>
  Public Class UsingPromptOptions
    Inherits UsingList(Of IPromptOption)

  End Class

  ''' <summary>
  ''' Delegate type used for the OK and Cancel handlers. Workflow delegate arguments are bound by
  ''' property name, so the name Parameters must match the "Parameters" key that
  ''' ShowPromptDialog.Execute passes to ScheduleDelegate.
  ''' </summary>
  Public Class UseParameters(Of T)
    Inherits ActivityDelegate

    Public Property Parameters As DelegateInArgument(Of T)
  End Class

  ''' <summary>
  ''' Subclasses implement only UseOption; Execute decides whether it runs and always handles
  ''' completion after the cancellation check.
  ''' </summary>
  Public MustInherit Class UsingPromptOption(Of T As IPromptOption)
    Inherits ObveVikActivityBase

    <RequiredArgument()>
    <Category("Input")>
    <Description("Prompt option which should be used.")>
    Public Property [Option] As InArgument(Of T)

    Protected MustOverride Sub UseOption(c As NativeActivityContext, [option] As T)

    ''' <summary>
    ''' Cancellation is checked before MyBase.Execute, and in that case the method returns without
    ''' calling OnCompleted.
    ''' </summary>
    Protected Overrides Sub Execute(c As NativeActivityContext)
      Dim obveVik = GetObveVik(c)
      If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
        Return
      End If
      MyBase.Execute(c)

      ' When the activity is disabled it still completes, so a workflow can switch it off without
      ' stalling.
      If Not IsEnabled.Get(c) Then
        OnCompleted(c)
        Return
      End If

      Dim value = [Option].Get(c)
      ' If the Option argument evaluates to Nothing, UseOption is skipped and the activity simply
      ' completes.
      If value IsNot Nothing Then
        UseOption(c, value)
      End If

      OnCompleted(c)

    End Sub
  End Class

  ''' <summary>
  ''' Unlike UsingPromptOption, this activity also completes at once when GetObveVik returns
  ''' Nothing, so in that case no dialog is shown.
  ''' </summary>
  <ActivityGroup("User Interaction")>
  Public Class ShowPromptDialog
    Inherits ObveVikActivityBase

    <RequiredArgument()>
    <Category("Header")>
    <Description("Prompt window title.")>
    Public Property Title As InArgument(Of String)

    <RequiredArgument()>
    <Category("Message")>
    <Description("Prompt message.")>
    Public Property Message As InArgument(Of String)

    <Category("Details")>
    <Description("Prompt message details.")>
    Public Property Details As InArgument(Of String)

    ''' <summary>
    ''' The default is the VB expression text """Ok""", a string literal, and it applies when the
    ''' designer leaves the argument unset.
    ''' </summary>
    <RequiredArgument()>
    <Category("Buttons")>
    <Description("Ok button text.")>
    Public Property OkButtonText As InArgument(Of String) = New VisualBasicValue(Of String)($"""Ok""")

    <RequiredArgument()>
    <Category("Buttons")>
    <Description("Cancel button text.")>
    Public Property CancelButtonText As InArgument(Of String) = New VisualBasicValue(Of String)($"""Cancel""")

    <Category("Buttons")>
    <Description("Ok button width.")>
    Public Property OkButtonWidth As InArgument(Of Integer) = New VisualBasicValue(Of Integer)($"100")

    <Category("Buttons")>
    <Description("Cancel button width.")>
    Public Property CancelButtonWidth As InArgument(Of Integer) = New VisualBasicValue(Of Integer)($"100")

    <Category("Buttons")>
    <Description("Cancel button visibility.")>
    Public Property CancelButtonVisibility As InArgument(Of Visibility) = New VisualBasicValue(Of Visibility)($"System.Windows.Visibility.Visible")

    <Category("Buttons")>
    <Description("Horizontal alignment of buttons.")>
    Public Property ButtonsHorizontalAlignment As InArgument(Of HorizontalAlignment) = New VisualBasicValue(Of HorizontalAlignment)($"System.Windows.HorizontalAlignment.Right")

    <Category("Behavior")>
    <Description("If set to True, forces the dialog to be always visible.")>
    Public Property TopMost As InArgument(Of Boolean) = New VisualBasicValue(Of Boolean)($"True")

    <Category("Window size")>
    <Description("Initial width of the dialog.")>
    Public Property Width As InArgument(Of Integer) = New VisualBasicValue(Of Integer)($"0")

    <Category("Window size")>
    <Description("Minimum width of the dialog.")>
    Public Property MinWidth As InArgument(Of Integer) = New VisualBasicValue(Of Integer)($"0")

    <Category("Window size")>
    <Description("Maximum width of the dialog.")>
    Public Property MaxWidth As InArgument(Of Integer) = New VisualBasicValue(Of Integer)($"0")

    <Category("Window size")>
    <Description("Initial height of the dialog.")>
    Public Property Height As InArgument(Of Integer) = New VisualBasicValue(Of Integer)($"0")

    <Category("Window size")>
    <Description("Minimum height of the dialog.")>
    Public Property MinHeight As InArgument(Of Integer) = New VisualBasicValue(Of Integer)($"0")

    <Category("Window size")>
    <Description("Maximum height of the dialog.")>
    Public Property MaxHeight As InArgument(Of Integer) = New VisualBasicValue(Of Integer)($"0")

    <Category("Window size")>
    <Description("Resize window to content.")>
    Public Property SizeToContent As InArgument(Of SizeToContent) = New VisualBasicValue(Of SizeToContent)($"System.Windows.SizeToContent.WidthAndHeight")

    <Category("Window location")>
    <Description("Defines window start-up location.")>
    Public Property WindowStartupLocation As InArgument(Of WindowStartupLocation) = New VisualBasicValue(Of WindowStartupLocation)($"System.Windows.WindowStartupLocation.CenterScreen")

    <Category("Window size")>
    <Description("Resize window to content.")>
    Public Property ResizeMode As InArgument(Of ResizeMode) = New VisualBasicValue(Of ResizeMode)($"System.Windows.ResizeMode.CanResize")

    <Category("Message")>
    <Description("Message font size.")>
    Public Property MessageFontSize As InArgument(Of Integer) = New VisualBasicValue(Of Integer)($"16")

    <Category("Message")>
    <Description("Message wrapping.")>
    Public Property MessageTextWrapping As InArgument(Of TextWrapping) = New VisualBasicValue(Of TextWrapping)($"System.Windows.TextWrapping.WrapWithOverflow")

    <Category("Details")>
    <Description("Details font size.")>
    Public Property DetailsFontSize As InArgument(Of Integer) = New VisualBasicValue(Of Integer)($"13")

    <Category("Details")>
    <Description("Details wrapping.")>
    Public Property DetailsTextWrapping As InArgument(Of TextWrapping) = New VisualBasicValue(Of TextWrapping)($"System.Windows.TextWrapping.WrapWithOverflow")

    ''' <summary>
    ''' The default is the VB expression List, which has to resolve where the workflow runs;
    ''' CreateParameters still tolerates a Nothing result.
    ''' </summary>
    <Category("Input")>
    <Description("Prompt dialog contents.")>
    Public Property Options As InArgument(Of List(Of IPromptOption)) = New VisualBasicValue(Of List(Of IPromptOption))($"List")

    ''' <summary>
    ''' Set right after the dialog returns and before any handler is scheduled, so Result and the
    ''' handler's argument are the same object.
    ''' </summary>
    <Category("Output")>
    <Description("Returns the modified prompt parameters.")>
    Public Property Result As OutArgument(Of PromptParameters)

    ''' <summary>
    ''' Hidden from the property grid. If a handler is Nothing or has no Handler activity, Execute
    ''' completes directly instead of scheduling it.
    ''' </summary>
    <Browsable(False)>
    Public Property OnOkButton As UseParameters(Of PromptParameters)
    <Browsable(False)>
    Public Property OnCancelButton As UseParameters(Of PromptParameters)

    Protected Overrides Sub Execute(c As NativeActivityContext)
      Dim obveVik = GetObveVik(c)
      If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
        Return
      End If

      MyBase.Execute(c)

      If Not IsEnabled.Get(c) Then
        OnCompleted(c)
        Return
      End If

      If obveVik Is Nothing Then
        OnCompleted(c)
        Return
      End If

      ' A fresh PromptParameters object is built on each execution from the current argument
      ' values.
      Dim parameters = CreateParameters(c)
      ' The branch below reads DialogResult from this same object after the call, so the state the
      ' call leaves in it decides which handler runs.
      obveVik.ShowPromptDialog(parameters)
      Result.Set(c, parameters)

      ' Must equal the UseParameters.Parameters property name, because the runtime matches the
      ' dictionary key to that delegate argument.
      Const delegateInArgument = "Parameters"

      ' True leads to OnOkButton; False leads to OnCancelButton, including when the Cancel button
      ' is hidden.
      If parameters.DialogResult Then
        If OnOkButton IsNot Nothing AndAlso OnOkButton.Handler IsNot Nothing Then
          Dim deleagteParam = New Dictionary(Of String, Object)
          deleagteParam.Add(delegateInArgument, parameters)
          ' OnCompleted is passed as the completion callback, so this activity completes only
          ' after the OK handler finishes, not here.
          c.ScheduleDelegate(OnOkButton, deleagteParam, AddressOf OnCompleted, Nothing)
        Else
          OnCompleted(c)
        End If
      Else
        If OnCancelButton IsNot Nothing AndAlso OnCancelButton.Handler IsNot Nothing Then
          Dim deleagteParam = New Dictionary(Of String, Object)
          deleagteParam.Add(delegateInArgument, parameters)
          ' The Cancel path mirrors the OK path and receives the same parameters object under the
          ' same key.
          c.ScheduleDelegate(OnCancelButton, deleagteParam, AddressOf OnCompleted, Nothing)
        Else
          OnCompleted(c)
        End If
      End If

    End Sub

    ''' <summary>
    ''' Evaluates every argument once in the given context, so expressions are not re-evaluated
    ''' later while the dialog is open.
    ''' </summary>
    Private Function CreateParameters(c As NativeActivityContext) As PromptParameters
      Dim parameters = New PromptParameters()

      With parameters
        .Title = Title.Get(c)
        .Message = Message.Get(c)
        .Details = Details.Get(c)
        .TopMost = TopMost.Get(c)
        .Width = Width.Get(c)
        .MinWidth = MinWidth.Get(c)
        .MaxWidth = MaxWidth.Get(c)
        .Height = Height.Get(c)
        .MinHeight = MinHeight.Get(c)
        .MaxHeight = MaxHeight.Get(c)
        .SizeToContent = SizeToContent.Get(c)
        .WindowStartupLocation = WindowStartupLocation.Get(c)
        .ResizeMode = ResizeMode.Get(c)
        .MessageFontSize = MessageFontSize.Get(c)
        .MessageTextWrapping = MessageTextWrapping.Get(c)
        .DetailsFontSize = DetailsFontSize.Get(c)
        .DetailsTextWrapping = DetailsTextWrapping.Get(c)
        .OkButtonText = OkButtonText.Get(c)
        .CancelButtonText = CancelButtonText.Get(c)
        .OkButtonWidth = OkButtonWidth.Get(c)
        .CancelButtonWidth = CancelButtonWidth.Get(c)
        .CancelButtonVisibility = CancelButtonVisibility.Get(c)
        .ButtonsHorizontalAlignment = ButtonsHorizontalAlignment.Get(c)
      End With

      ' Only items that are SettingBase instances reach parameters.Settings, in their original
      ' order, and other items are dropped without error. For example, a list of three options
      ' where the second is not a SettingBase yields two settings, the first and third. A Nothing
      ' list adds no settings.
      Dim optionList = Me.Options.Get(c)
      If optionList IsNot Nothing Then
        For Each promptOption In optionList
          Dim setting = TryCast(promptOption, SettingBase)
          If setting IsNot Nothing Then
            parameters.Settings.Add(setting)
          End If
        Next
      End If

      Return parameters
    End Function

  End Class

End Namespace
