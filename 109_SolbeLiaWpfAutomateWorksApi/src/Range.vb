' Connects a WPF element to a workbook range found through the element's DataContext, which must
' be an IWorkbookPresenter with a loaded workbook, and keeps a value that subclasses refresh in
' UpdateValue. The connection is rebuilt whenever the DataContext changes. For indirect ranges it
' is also rebuilt whenever the helper StringRange that holds the range name gets a new value. Each
' reconnect looks the range up again and rereads the value. While a value is being filled from the
' workbook, UpdatingValueByMyself is true, so subclasses can tell reads apart from user edits.
' Property access and the ValueChanged event are marshalled to the object's dispatcher thread.
Option Explicit On
Option Infer On
Option Strict On

Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks

Public MustInherit Class Range
  Inherits DependencyObject
  Implements IDisposable

  Protected Sub New(ByVal targetObject As FrameworkElement, ByVal rangeName As String, ByVal indirect As Boolean, ByVal transpose As Boolean)
    _targetObject = targetObject
    _rangeName = rangeName
    _indirect = indirect
    _transpose = transpose
    ' Ids come from a shared counter that starts at 0, so each instance gets the next number.
    _id = _nextId
    _nextId += 1
    ' This runs before the subclass constructor body, so a subclass UpdateValue called from here
    ' sees its own fields still unassigned.
    ConnectTo(targetObject.DataContext)
  End Sub

  Protected MustOverride Sub UpdateValue()

  Protected ReadOnly Property Id As Integer
    Get
      Return _id
    End Get
  End Property
  Private _id As Integer
  Private Shared _nextId As Integer

  Public ReadOnly Property Transpose As Boolean
    Get
      Return _transpose
    End Get
  End Property
  Private _transpose As Boolean

  Public ReadOnly Property Indirect As Boolean
    Get
      Return _indirect
    End Get
  End Property
  Private _indirect As Boolean

  Private WithEvents _rangeNameHelper As StringRange
  Private _rangeName As String

  Public ReadOnly Property RangeName As String
    Get
      ' For indirect ranges the name is whatever text the helper range currently holds, and
      ' _rangeName then names the range that the helper reads.
      If _rangeNameHelper Is Nothing Then
        Return _rangeName
      End If
      Return _rangeNameHelper.Value
    End Get
  End Property

  Private WithEvents _targetObject As FrameworkElement
  Public ReadOnly Property TargetObject As FrameworkElement
    Get
      Return _targetObject
    End Get
  End Property

  Private WithEvents _range As IRange
  ''' <summary>
  ''' c, Range, TargetRange and ValueRange all return the same _range.
  ''' </summary>
  Friend ReadOnly Property c As IRange
    Get
      Return _range
    End Get
  End Property

  Friend ReadOnly Property Range As IRange
    Get
      Return _range
    End Get
  End Property

  Friend ReadOnly Property TargetRange As IRange
    Get
      Return _range
    End Get
  End Property

  Friend ReadOnly Property ValueRange As IRange
    Get
      Return _range
    End Get
  End Property

  Friend Overridable ReadOnly Property ValidationRules As ValidationRule()
    Get
      Return {}
    End Get
  End Property

  Friend Overridable ReadOnly Property Converter As IValueConverter
    Get
      Return Nothing
    End Get
  End Property

  Protected ReadOnly Property UpdatingValueByMyself As Boolean
    Get
      Return _updatingValueByMyself
    End Get
  End Property
  Private _updatingValueByMyself As Boolean

  Private Function ShouldInvoke() As Boolean
    ' True when called from any thread other than the one that owns this DependencyObject.
    Return Me.Dispatcher.Thread IsNot Thread.CurrentThread
  End Function

  Protected Sub SetValue(ByVal dp As DependencyProperty, ByVal value As Object)
    If ShouldInvoke() Then
      ' Dispatcher.Invoke is synchronous, so the caller waits until the value is set.
      Me.Dispatcher.Invoke(New Action(Of DependencyProperty, Object)(AddressOf MyBase.SetValue), dp, value)
    Else
      MyBase.SetValue(dp, value)
    End If
  End Sub

  Protected Function GetValue(Of T)(ByVal dp As DependencyProperty) As T
    If ShouldInvoke() Then
      Return CType(Me.Dispatcher.Invoke(New Func(Of DependencyProperty, Object)(AddressOf MyBase.GetValue), dp), T)
    Else
      Return CType(MyBase.GetValue(dp), T)
    End If
  End Function

  Public ReadOnly Property ServiceContainer As IServiceContainer
    Get
      Return _serviceContainer
    End Get
  End Property
  Private _serviceContainer As IServiceContainer

  Friend Sub ConnectTo(ByVal target As Object)

    Dim workbookPresenter = TryCast(target, IWorkbookPresenter)
    If workbookPresenter IsNot Nothing Then
      _serviceContainer = workbookPresenter.ServiceContainer
      If workbookPresenter.Workbook IsNot Nothing Then
        Try
          ' The helper is created once and reused on later reconnects; it is built with indirect
          ' False, so its own name is used directly.
          If _indirect And _rangeNameHelper Is Nothing Then
            _rangeNameHelper = New StringRange(_targetObject, _rangeName, False)
            _rangeNameHelper.ConnectTo(target)
          End If
          ' Each failure below leaves _range as it was, which is Nothing when this is reached from
          ' the change handlers.
          _range = workbookPresenter.Workbook.GetRange(RangeName, _transpose)
        Catch ex As ConnectionLostException
          Dim translationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
          Dim stringBuilder As New Text.StringBuilder
          stringBuilder.AppendLine(translationProvider.Translate("Modes.AutomateMode.Messages.ExcelConnectionLost"))
          Dim focusable As New Focusable(_targetObject)
          ServiceContainer.GetService(Of IMessageService)().ReportMessage(Severity.Error, stringBuilder.ToString, Me.GetType.Name, focusable)
        Catch ex As WorksheetNotFoundException
          Dim messageService As IMessageService = ServiceContainer.GetService(Of IMessageService)()
          If messageService Is Nothing Then
            ' Without a message service, the exception goes to the caller.
            Throw
          End If
          Dim translated As String = String.Format(ServiceContainer.GetService(Of ITranslationProvider)().Translate("Modes.AutomateMode.Messages.WorksheetNotFoundException"), Me.GetType.Name, ex.SheetName)
          Dim focusable As New Focusable(_targetObject)
          messageService.ReportMessage(Severity.Error, translated, Me.GetType.Name, focusable)
        Catch ex As RangeNotFoundException
          Dim messageService As IMessageService = ServiceContainer.GetService(Of IMessageService)()
          If messageService Is Nothing Then
            Throw
          End If
          Dim translated As String = String.Format(ServiceContainer.GetService(Of ITranslationProvider)().Translate("Modes.AutomateMode.Messages.RangeNotFoundException"), Me.GetType.Name, ex.RangeName)
          Dim focusable As New Focusable(_targetObject)
          messageService.ReportMessage(Severity.Error, translated, Me.GetType.Name, focusable)
        Catch ex As Exception
          Dim messageService As IMessageService = ServiceContainer.GetService(Of IMessageService)()
          If messageService Is Nothing Then
            Throw
          End If
          Dim translationProvider As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
          ' Other exceptions are looked up by their type name, for example
          ' Modes.AutomateMode.Messages.InvalidOperationException, and fall back to the exception
          ' message when no translation exists; they are reported as information, not as errors.
          Dim translationKey = String.Format("Modes.AutomateMode.Messages.{0}", ex.GetType.Name)
          Dim translated As String = translationProvider.Translate(translationKey)
          If String.IsNullOrEmpty(translated) Then
            translated = ex.Message
          End If
          Dim focusable As New Focusable(_targetObject)
          messageService.ReportMessage(Severity.Information, translated, Me.GetType.Name, focusable)
        End Try
        ' UpdateValue runs even when the lookup failed, so subclasses must handle a Nothing range;
        ' the Finally clears the flag even if UpdateValue throws.
        _updatingValueByMyself = True
        Try
          UpdateValue()
        Finally
          _updatingValueByMyself = False
        End Try
      End If
    End If
  End Sub

  Private Sub _rangeNameHelper_ValueChanged(sender As Object, e As EventArgs) Handles _rangeNameHelper.ValueChanged
    ' Clearing _range also detaches its PropertyChanged handler; the new name is then looked up
    ' through ConnectTo.
    _range = Nothing
    If _targetObject IsNot Nothing Then
      If _targetObject.DataContext IsNot Nothing Then
        ConnectTo(_targetObject.DataContext)
      End If
    End If
  End Sub

  Private Sub _range_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles _range.PropertyChanged
    Select Case e.PropertyName
      ' Only a Value change triggers a reread; other property names are ignored.
      Case "Value"
        Try
          _updatingValueByMyself = True
          If ShouldInvoke() Then
            ' The flag is set before marshalling, so the reread on the dispatcher thread still
            ' sees it.
            Me.Dispatcher.Invoke(New Action(AddressOf UpdateValue))
          Else
            UpdateValue()
          End If
        Catch ex As Exception
          Dim messageService As IMessageService = ServiceContainer.GetService(Of IMessageService)()
          If messageService Is Nothing Then
            Throw
          End If
          Dim focusable As New Focusable(_targetObject)
          ' This message is fixed English text, unlike the translated messages in ConnectTo.
          messageService.ReportMessage(Severity.Error, String.Format("Failed to update to range '{0}'", RangeName), Me.GetType.Name, focusable)
        Finally
          _updatingValueByMyself = False
        End Try
    End Select
  End Sub

  Private Sub _targetObject_DataContextChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs) Handles _targetObject.DataContextChanged
    ' A Nothing DataContext leaves the instance disconnected until a later change.
    _range = Nothing
    If _targetObject IsNot Nothing Then
      If _targetObject.DataContext IsNot Nothing Then
        ConnectTo(_targetObject.DataContext)
      End If
    End If
  End Sub

  Public Shared Function GetInstance(ByVal targetObject As DependencyObject, ByVal targetProperty As DependencyProperty) As Range
    ' Expects a binding on targetProperty; the result is Nothing when the binding's Source is not
    ' a Range.
    Dim binding = BindingOperations.GetBinding(targetObject, targetProperty)
    Return TryCast(binding.Source, Range)
  End Function

  Public Event ValueChanged As EventHandler

  Protected Sub OnValueChanged(ByVal e As EventArgs)
    If ShouldInvoke() Then
      ' Re-enters itself on the dispatcher thread, so handlers always run there.
      Me.Dispatcher.Invoke(New Action(Of EventArgs)(AddressOf OnValueChanged), e)
    Else
      RaiseEvent ValueChanged(Me, e)
    End If
  End Sub

#Region "IDisposable Support"

  ''' <summary>
  ''' This drops references and disposes the indirect name helper. Clearing the WithEvents fields also detaches their event
  ''' handlers.
  ''' </summary>
  Protected Overridable Sub Dispose(Disposing As Boolean)
    If Not disposedValue Then
      If Disposing Then
        If _rangeNameHelper IsNot Nothing Then
          _rangeNameHelper.Dispose()
          _rangeNameHelper = Nothing
        End If
        _targetObject = Nothing
        _range = Nothing
      End If
    End If
    ' The flag is set on both paths, so a second Dispose call does nothing.
    disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  Private disposedValue As Boolean

#End Region

End Class
