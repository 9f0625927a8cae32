' Finds the presenter for a view by walking up the logical tree to the nearest ancestor whose
' DataContext is an IPresenter. It then asks that presenter's IPresenterFactory service for a new
' presenter chained to it. Both GetPresenter overloads return Nothing in the designer, when no
' ancestor presenter is found and when no factory service is registered, so callers must handle
' Nothing. IsInDesignMode can be called from any thread.
Imports System
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Interfaces.Application


Friend Class PresenterHelper

  Public Sub New()

  End Sub

  ''' <summary>
  ''' Creates a presenter of the given interface type for element, chained to the nearest ancestor
  ''' presenter. Returns Nothing in the designer, when no ancestor presenter is found or when no
  ''' IPresenterFactory is registered.
  ''' </summary>
  Friend Shared Function GetPresenter(ByVal element As FrameworkElement, ByVal presenterInterfaceType As Type) As IPresenter
    If element Is Nothing Then
      Throw New ArgumentNullException(NameOf(element))
    End If

    ' Design mode is checked before any tree walk or service lookup, so designer surfaces never
    ' reach the factory.
    If IsInDesignMode(element) Then
      Return Nothing
    End If

    Dim parentPresenter As IPresenter = PresenterHelper.GetParentPresenter(element)
    If parentPresenter Is Nothing Then
      Return Nothing
    End If
    Dim presenterFactory As IPresenterFactory = parentPresenter.ServiceContainer.GetService(Of IPresenterFactory)()

    If presenterFactory Is Nothing Then
      Return Nothing
    End If

    If parentPresenter Is Nothing Then
      Return presenterFactory.CreatePresenter(presenterInterfaceType)
    Else
      Return presenterFactory.CreatePresenter(parentPresenter, presenterInterfaceType)
    End If
  End Function

  ''' <summary>
  ''' This overload passes the element itself, as IView, to the factory instead of an interface
  ''' type. The IView check comes after the design-mode check, so an element that is not a view
  ''' throws only at run time.
  ''' </summary>
  Friend Shared Function GetPresenter(ByVal element As FrameworkElement) As IPresenter
    If element Is Nothing Then
      Throw New ArgumentNullException(NameOf(element))
    End If

    If IsInDesignMode(element) Then
      Return Nothing
    End If

    Dim view As IView = TryCast(element, IView)

    If view Is Nothing Then
      Throw New ArgumentException($"{element.GetType.Name} does not implement IView interface.")
    End If

    Dim parentPresenter As IPresenter = PresenterHelper.GetParentPresenter(element)
    If parentPresenter Is Nothing Then
      Return Nothing
    End If
    Dim presenterFactory As IPresenterFactory = parentPresenter.ServiceContainer.GetService(Of IPresenterFactory)()

    If presenterFactory Is Nothing Then
      Return Nothing
    End If

    If parentPresenter Is Nothing Then
      Return presenterFactory.CreatePresenter(view)
    Else
      Return presenterFactory.CreatePresenter(parentPresenter, view)
    End If
  End Function

  ''' <summary>
  ''' Starts at the element's logical Parent, not at the element, so an element's own DataContext is
  ''' never taken as its parent presenter. The walk stops at the first match, or at a parent that is
  ''' not a FrameworkElement. Because DataContext is inherited, a parent's value may come from
  ''' higher up the tree.
  ''' </summary>
  Private Shared Function GetParentPresenter(ByVal element As FrameworkElement) As IPresenter
    If element Is Nothing Then
      Return Nothing
    End If

    Dim frameworkParent As FrameworkElement = TryCast(element.Parent, FrameworkElement)
    Dim presenter As IPresenter = Nothing

    While presenter Is Nothing And frameworkParent IsNot Nothing
      presenter = TryCast(frameworkParent.DataContext, IPresenter)
      frameworkParent = TryCast(frameworkParent.Parent, FrameworkElement)
    End While

    Return presenter
  End Function

  Friend Shared Function IsInDesignMode(ByVal element As DependencyObject) As Boolean
    ' Dependency properties must be read on the element's dispatcher thread. From any other
    ' thread, the read is marshalled with a synchronous Dispatcher.Invoke, which blocks until the
    ' UI thread runs it.
    If System.Threading.Thread.CurrentThread Is element.Dispatcher.Thread Then
      Return System.ComponentModel.DesignerProperties.GetIsInDesignMode(element)
    Else
      Return CBool(element.Dispatcher.Invoke(New Func(Of DependencyObject, Boolean)(AddressOf System.ComponentModel.DesignerProperties.GetIsInDesignMode), element))
    End If
  End Function

End Class
